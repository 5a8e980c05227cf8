/*
 * Describes one column of a view: its name, display name, SQL type, visibility, sorting and
 * grouping function.
 */
using System.Data;
using QuataRo.Tariscope.WebAdministration.Export;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class ViewFieldModel
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public SqlDbType DataType { get; set; }
        public bool Visible { get; set; }
        public bool SortedBy { get; set; }
        public SortDirection SortedDirection { get; set; }
        public GroupFunction Grouping { get; set; }
        /// <summary>
        /// Setting true does nothing; only false clears grouping, to Default.
        /// </summary>
        public bool GroupedBy
        {
            // Only the Grouped function reads as true; any other function value reads false.
            get => Grouping == GroupFunction.Grouped;
            set
            {
                if (!value)
                    Grouping = GroupFunction.Default;
            }
        }
        /// <summary>
        /// These four fixed column names are reported as disabled; the match is exact and
        /// case-sensitive.
        /// </summary>
        public bool IsDisabled => Name == "ID" || Name == "PBXID" || Name == "ParentCallID" || Name == "AbonentID";

        public override string ToString()
        {
            return $"Visible: {Visible}, SortedBy: {SortedBy}, Grouping: {Grouping}";
        }
    }
}
