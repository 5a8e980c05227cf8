/*
 * Holds one grid view's settings: appearance values for display and the query inputs that
 * DataGridViewExtensions reads to build SQL. Strings and lists start empty rather than null.
 */
using System.Collections.Generic;

namespace QuataRo.Shared.ViewModels
{
    public class FilterGridView
    {
        public float FontSize { get; set; }
        public System.DateTime ModificationDate { get; set; }
        public bool RequestHiddenFields { get; set; }
        /// <summary>
        /// Zero or less adds no TOP clause, and GetSql also ignores it when paging.
        /// </summary>
        public int RowLimit { get; set; }
        public bool FullRowSelection { get; set; }
        public bool UseAlternateBackColor { get; set; }

        public string AlternateBackgroundColor { get; set; } = string.Empty;
        public string BackgroundColor { get; set; } = string.Empty;
        public System.Collections.Generic.List<string> Bookmarks { get; set; } = new List<string>();
        public System.Collections.Generic.List<ColoringData> ColoringRows { get; set; } = new List<ColoringData>();
        public string ConstantFilter { get; set; } = string.Empty;
        public System.Collections.Generic.List<FilterViewField> Fields { get; set; } = new List<FilterViewField>();
        public string Filter { get; set; } = string.Empty;
        public string FontName { get; set; } = string.Empty;
        public string ForeColor { get; set; } = string.Empty;
        public string Source { get; set; } = string.Empty;
        /// <summary>
        /// Entries are matched to Fields by ShortName, in ORDER BY order; an empty list orders by
        /// ID.
        /// </summary>
        public System.Collections.Generic.List<string> SortedFieldNames { get; set; } = new List<string>();
        public string ViewType { get; set; } = string.Empty;
    }
}
