/*
 * Presents a list of strings, held in ProfilesForExport, as a one-column table for the export
 * interfaces, and sorts such lists in the direction given by the inherited IsAsc flag. Every row
 * reads from ProfilesForExport, so it must be set before RowsCount or GetCellText is called.
 * Sizes, visibility and cell type are fixed, and styles come from a lazily built style wrapper.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Export;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ADHelpManager : CookieBase<string>, IExport, ITariscopeExportTable
    {
        public ADHelpManager() : base("ADHelp")
        {

        }
        public string ColumnName = "Pofile Name";
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }
        /// <summary>
        /// Returns a new sorted list and leaves the input unchanged; it uses the default string
        /// ordering, ascending when IsAsc is true and descending otherwise.
        /// </summary>
        public override List<string> Sort(List<string> list)
        {
            if (!IsAsc)
            {
                return list.OrderByDescending(item => item).ToList();
            }
            else
            {
                return list.OrderBy(item => item).ToList();
            }
        }

        public List<string> ProfilesForExport { get; set; }

        public ExportTo Format
        {
            get;
            set;
        }

        public int ColumnsCount { get { return 1; } }

        public int RowsCount
        {
            get
            {
                return ProfilesForExport.Count;
            }
        }

        /// <summary>
        /// Row -1 stands for the header row and gets the head style; every other row, in any
        /// column, gets the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
                return Style.Value.GetHeadStyle();
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// The column argument is ignored because the table has one column; a null entry is
        /// exported as an empty string.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            return ProfilesForExport[row] ?? "";
        }

        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public string GetColumnName(int column)
        {
            return ColumnName;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public int GetColumnWidth(int column)
        {
            return 800;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }
    }
}
