/*
 * Prepares lists of Issue records for a web grid and for table export. Search and Sort filter and
 * order a list the caller hands in, and Sort reads the sort column and direction kept by the
 * CookieBase base class. The export members read the ForExport list row by row through the
 * ITariscopeExportTable getters. ForExport must therefore be assigned before any row count or cell
 * is requested.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Services;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class IssueStoreDataManager : CookieBase<Issue>, IExport, QuataRo.Shared.Export.ITariscopeExportTable
    {
        /// <summary>
        /// Lazy waits to build ExportStyleWraper with its parameterless constructor until a style
        /// getter first reads Value. The default Lazy mode builds it only once, even under
        /// concurrent first access.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// Holds the headers by column index. Its five entries must stay in step with ColumnsCount
        /// and with the cases of GetCellType and GetCellText.
        /// </summary>
        public string[] ColumnNames =  { "ID", "Start date", "End date", "Abonent ID", "Status" };



        public IssueStoreDataManager() : base("IssueStoreData") { }


        #region Filte and sort

        /// <summary>
        /// Keeps elements whose AbonentID, written as decimal text, contains Search as an ordinal
        /// substring, and input order is preserved. For example, AbonentID 1203 matches "20" but
        /// not "02". A null or whitespace Search returns the given list itself, not a copy.
        /// </summary>
        public List<Issue> Search(List<Issue> list, string Search)
        {

            if (string.IsNullOrWhiteSpace(Search))
                return list;

            List<Issue> Matched = new List<Issue>();

            foreach (var element in list)
                if (element.AbonentID.ToString().Contains(Search))
                    Matched.Add(element);

            return Matched;
        }

        public override void InitColumns()
        {
            // An empty dictionary leaves this grid with no per-column settings for the base class
            // to track.
            Columns = new Dictionary<string, bool>();
        }


        /// <summary>
        /// The keys are property names, so "StartDate" sorts, while the export header text "Start
        /// date" would fall through to the default case.
        /// </summary>
        public override List<Issue> Sort(List<Issue> list)
        {
            switch (SortColumnName)
            {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
                case "StartDate":
                    return IsAsc ? list.OrderBy(item => item.StartDate).ToList() : list.OrderByDescending(item => item.StartDate).ToList();
                // EndDate is nullable. OrderBy puts issues with no end date first when ascending
                // and last when descending.
                case "EndDate":
                    return IsAsc ? list.OrderBy(item => item.EndDate).ToList() : list.OrderByDescending(item => item.EndDate).ToList();
                case "AbonentID":
                    return IsAsc ? list.OrderBy(item => item.AbonentID).ToList() : list.OrderByDescending(item => item.AbonentID).ToList();
                case "Status":
                    return IsAsc ? list.OrderBy(item => item.Status).ToList() : list.OrderByDescending(item => item.Status).ToList();
                // An unknown or unset column name returns the same list instance unsorted.
                default:
                    return list;

            }
        }

        #endregion

        #region Export

        public List<Issue> ForExport { get; set; }

        public ExportTo Format { get; set; }

        public int ColumnsCount => 5;

        /// <summary>
        /// Throws NullReferenceException while ForExport is still null.
        /// </summary>
        public int RowsCount => ForExport.Count;



        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(int); // ID
                case 1: return typeof(DateTime); // DateTime
                case 2: return typeof(DateTime); // DateTime
                case 3: return typeof(int); // abonentID
                case 4: return typeof(IssueStatusEnum); // IssueStatusEnum

                default: return typeof(string);
            }
        }

        /// <summary>
        /// An index past 4 throws IndexOutOfRangeException here, unlike GetCellType and
        /// GetCellText, which fall back to a default.
        /// </summary>
        public string GetColumnName(int column)
        {
            return ColumnNames[column];
        }

        public int GetColumnWidth(int column)
        {
            // Every column gets the same width: 160 for Excel and 250 for other formats. Five
            // columns therefore span 800 or 1250 units.
            return Format == ExportTo.Excel ? 160 : 250;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return ForExport[row].ID.ToString();
                // DateTime.ToString uses the current culture, so the exported date text depends on
                // the server's culture settings.
                case 1: return ForExport[row].StartDate.ToString();
                // A missing end date becomes an empty cell instead of text.
                case 2:  return ForExport[row].EndDate == null ? "" : ForExport[row].EndDate.Value.ToString();
                case 3: return ForExport[row].AbonentID.ToString();
                // Enum ToString gives the member name, or the number if the value is not a defined
                // member.
                case 4: return ForExport[row].Status.ToString();
                default: return string.Empty;
            }
        }

        public QuataRo.Shared.Export.ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public QuataRo.Shared.Export.ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 stands for the header row and gets the head style; all data cells share the
            // regular style.
            if (row == -1)
                return Style.Value.GetHeadStyle();

            return Style.Value.GetRegularStyle();
        }

        #endregion
    }
}
