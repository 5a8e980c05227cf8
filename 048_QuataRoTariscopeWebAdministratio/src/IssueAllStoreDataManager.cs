/*
 * Serves the list of issues for an administration grid and for its export. Search filters by text,
 * Sort orders by the base class's current sort column and direction, and the ITariscopeExportTable
 * members describe the rows of ForExport cell by cell. The constructor passes the name
 * "IssueAllStoreData" to CookieBase, and InitColumns supplies the column keys with their default
 * visibility. ForExport must be set before RowsCount or GetCellText are called, because both read
 * it.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class IssueAllStoreDataManager : CookieBase<Issue>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Matches by substring of the decimal AbonentID or TypeID, so "12" keeps an issue with
        /// AbonentID 312 or TypeID 120; a blank or whitespace search returns the input list itself,
        /// not a copy.
        /// </summary>
        public List<Issue> Search(List<Issue> list, string Search)
        {
            if (string.IsNullOrWhiteSpace(Search))
                return list;
            List<Issue> result = new List<Issue>();
            foreach (var item in list)
            {
                if (item.AbonentID.ToString().Contains(Search) || item.TypeID.ToString().Contains(Search))
                    result.Add(item);
            }
            return result;
        }

        public IssueAllStoreDataManager(): base("IssueAllStoreData")
        {
        }

        /// <summary>
        /// Header texts for export, looked up by column index in GetColumnName.
        /// </summary>
        public string[] ColumnNames = new string[]{ "ID", "Start date", "End date", "Abonent ID", "Type ID", "Status", "Total messages", "Abonent dont read", "Admin dont read"};

        /// <summary>
        /// Column keys with their default visibility; only id, start, abonent, type and st are
        /// shown by default.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>()
            {
                { "id", true },
                { "start", true },
                { "end", false },
                { "abonent", true },
                { "type", true },
                { "st", true },
                { "total", false },
                { "unread1", false },
                { "unread2", false },
                { "usrd", false },
            };
        }

        /// <summary>
        /// Orders by SortColumnName in the direction given by IsAsc and returns a new list;
        /// "UserID" sorts by ID just like "ID", and an unknown name returns the input list
        /// unchanged and uncopied.
        /// </summary>
        public override List<Issue> Sort(List<Issue> list)
        {
            switch (SortColumnName)
            {
                case "UserID":
                case "ID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ID).ToList();
                    return list.OrderBy(item => item.ID).ToList();
                case "StartDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.StartDate).ToList();
                    return list.OrderBy(item => item.StartDate).ToList();
                case "EndDate":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.EndDate).ToList();
                    return list.OrderBy(item => item.EndDate).ToList();
                case "AbonentID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentID).ToList();
                    return list.OrderBy(item => item.AbonentID).ToList();
                case "TypeID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.TypeID).ToList();
                    return list.OrderBy(item => item.TypeID).ToList();
                case "Status":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Status).ToList();
                    return list.OrderBy(item => item.Status).ToList();
                case "MessagesCount":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.MessagesCount).ToList();
                    return list.OrderBy(item => item.MessagesCount).ToList();
                case "AbonentUnreadMessagesCount":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AbonentUnreadMessagesCount).ToList();
                    return list.OrderBy(item => item.AbonentUnreadMessagesCount).ToList();
                case "AdminUnreadMessagesCount":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.AdminUnreadMessagesCount).ToList();
                    return list.OrderBy(item => item.AdminUnreadMessagesCount).ToList();
                default:
                    return list;
            }
        }

        /// <summary>
        /// The Lazy wrapper creates the style object only when a style is first requested.
        /// </summary>
        public System.Lazy<ExportStyleWraper> Style { get; set; } = new System.Lazy<ExportStyleWraper>();
        public List<Issue> ForExport { get; set; }
        public ExportTo Format { get; set; }

        #region ITariscopeExportTable
        public int ColumnsCount => 10;
        public int RowsCount => ForExport.Count;
        /// <summary>
        /// Row -1 stands for the header row and gets the head style; the column argument is
        /// ignored.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            return row == -1 ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        }
        /// <summary>
        /// Column indexes follow the order of ColumnNames; an issue with no EndDate gives an empty
        /// cell, and any index outside 0–8 gives an empty string. Dates are formatted with the
        /// current culture's default format.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return ForExport[row].ID.ToString();
                case 1:
                    return ForExport[row].StartDate.ToString();
                case 2:
                    return ForExport[row].EndDate == null ? string.Empty : ForExport[row].EndDate.Value.ToString();
                case 3:
                    return ForExport[row].AbonentID.ToString();
                case 4:
                    return ForExport[row].TypeID.ToString();
                case 5:
                    return ForExport[row].Status.ToString();
                case 6:
                    return ForExport[row].MessagesCount.ToString();
                case 7:
                    return ForExport[row].AbonentUnreadMessagesCount.ToString();
                case 8:
                    return ForExport[row].AdminUnreadMessagesCount.ToString();
                default:
                    return string.Empty;
            }
        }
        /// <summary>
        /// Gives the value type behind each column's text, in the same column order as GetCellText;
        /// indexes not listed are reported as string.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0:
                case 3:
                case 4:
                case 6:
                case 7:
                case 8:
                    return typeof(int);
                case 1:
                case 2:
                    return typeof(DateTime);
                case 5:
                    return typeof(IssueStatusEnum);
                default:
                    return typeof(string);
            }
        }
        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public string GetColumnName(int column)
        {
            return ColumnNames[column];
        }
        /// <summary>
        /// Reads the visibility flag at that position from the base class's GetTableColumns.
        /// </summary>
        public bool GetColumnVisible(int column)
        {
            return GetTableColumns()[column];
        }

        /// <summary>
        /// When Format holds the default ExportTo value, 800 is split evenly over the visible
        /// columns, e.g. 4 visible columns give 200 each; any other format uses a fixed 200.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            return Format != default(ExportTo) ? 200 : 800 / GetTableColumns().Count(x => x);
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Every row in ForExport is exported.
        /// </summary>
        public bool GetRowVisible(int row)
        {
            return true;
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }
        #endregion
    }
}
