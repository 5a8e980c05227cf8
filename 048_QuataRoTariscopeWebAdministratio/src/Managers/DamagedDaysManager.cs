/*
 * Manages damaged-day records for a sortable, searchable list and for table export. Records are
 * read from and written to the DamagedDays DAL class. A record is identified by Year, Month, Day
 * and PBXID, so Update and Delete locate records by those four fields. For export, LoadForExport
 * must be called first, because RowsCount and GetCellText read the ForExport snapshot.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers
{
    public class DamagedDaysManager : CookieBase<DamagedDay>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Snapshot filled by LoadForExport. It is null until then, so RowsCount and GetCellText
        /// throw if called earlier.
        /// </summary>
        private List<DamagedDay> ForExport;
        /// <summary>
        /// Indexed by column number in GetColumnName. The order matches the cases in GetCellType
        /// and GetCellText.
        /// </summary>
        public string[] ColumnHeaders = new string[]
        {
        "Year",
        "Month",
        "Day",
        "PBX",
        "Description"
        };

        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public DamagedDaysManager() : base("DamagedDays")
        {
        }

        public List<DamagedDay> Load()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DamagedDays.Instance(con).Load();
        }

        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>()
            {
            };
        }

        public override List<DamagedDay> Sort(List<DamagedDay> list)
        {
            // An unknown column name returns the list unchanged. "Equipment" sorts by the nullable
            // PBXID, and LINQ's default comparer puts null IDs first in ascending order.
            switch (SortColumnName)
            {
                case "Year":
                    return IsAsc ? list.OrderBy(item => item.Year).ToList() : list.OrderByDescending(item => item.Year).ToList();
                case "Month":
                    return IsAsc ? list.OrderBy(item => item.Month).ToList() : list.OrderByDescending(item => item.Month).ToList();
                case "Day":
                    return IsAsc ? list.OrderBy(item => item.Day).ToList() : list.OrderByDescending(item => item.Day).ToList();
                case "Equipment":
                    return IsAsc ? list.OrderBy(item => item.PBXID).ToList() : list.OrderByDescending(item => item.PBXID).ToList();
                case "Description":
                    return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
            }
            return list;
        }

        public List<DamagedDay> Search(List<DamagedDay> list, string Search)
        {
            if (string.IsNullOrWhiteSpace(Search))
                return list;
            var result = new List<DamagedDay>();
            Search = Search.ToLower();
            foreach (var record in list)
            {
                // Year, month and day must equal the search text exactly, while the description
                // only has to contain it, ignoring case. For example, "3" matches month 3 or day 3
                // but not day 13, and "ann" matches the description "Annual check".
                if (record.Year.ToString() == Search || record.Month.ToString() == Search || record.Day.ToString() == Search || record.Description.ToLower().Contains(Search))
                    result.Add(record);
            }
            return result;
        }

        public bool Add(int Year, byte Month, byte Day, int? PBXID, string Description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DamagedDays.Instance(con).Add(new DamagedDay
                {
                    Year = Year,
                    Month = Month,
                    Day = Day,
                    PBXID = PBXID,
                    Description = Description ?? ""
                });
        }

        public bool Update(int Year, byte Month, byte Day, int? PBXID, int NYear, byte NMonth, byte NDay, int? NPBXID, string Description)
        {
            // The first object locates the existing record by its old key fields. The second
            // object carries the new key and the description, so one call can change the date, the
            // device, or both.
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DamagedDays.Instance(con).Update(new DamagedDay
                {
                    Year = Year,
                    Month = Month,
                    Day = Day,
                    PBXID = PBXID
                }, new DamagedDay
                {
                    Year = NYear,
                    Month = NMonth,
                    Day = NDay,
                    PBXID = NPBXID,
                    Description = Description ?? ""
                });
        }

        public bool Delete(int Year, byte Month, byte Day, int? PBXID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DamagedDays.Instance(con).Delete(new DamagedDay
                {
                    Year = Year,
                    Month = Month,
                    Day = Day,
                    PBXID = PBXID
                });
        }

        public bool DeleteAll()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
                return DamagedDays.Instance(con).DeleteAll();
        }

        public void LoadForExport()
        {
            ForExport = Load();
        }

        public ExportTo Format { get; set; }

        public int ColumnsCount => 5;

        public int RowsCount => ForExport.Count;

        /// <summary>
        /// Columns 0 to 2 are reported as int and the rest as string, while GetCellText still
        /// returns text for every column.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(int);
                case 1: return typeof(int);
                case 2: return typeof(int);
                case 3: return typeof(string);
                case 4: return typeof(string);
                default: return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            return 160;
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
                // For int values, ToString never returns null, so the fallback has no effect. For
                // a null PBXID, Nullable.ToString returns an empty string.
                case 0: return ForExport[row].Year.ToString() ?? "";
                case 1: return ForExport[row].Month.ToString() ?? "";
                case 2: return ForExport[row].Day.ToString() ?? "";
                case 3: return ForExport[row].PBXID.ToString() ?? "";
                case 4: return ForExport[row].Description ?? "";
                default: return string.Empty;
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 stands for the header row and gets the head style. All other rows get the
            // regular style.
            if (row == -1)
                return Style.Value.GetHeadStyle();
            return Style.Value.GetRegularStyle();
        }

    }
}
