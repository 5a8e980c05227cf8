/*
 * Manages special-date records stored per ID and year. Each operation opens its own connection
 * from TariscopeSettings, works through DateModifiers, and maps records to FullDayTypeModel and
 * back. Load fetches a list, and Search and Sort then filter and order it in memory. Get, Add,
 * Edit and Delete act on a single record. For export, a caller fills ForExport and Format, and the
 * ITariscopeExportTable members then read a five-column table cell by cell from that list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared.Export;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class DayTypesManager : CookieBase<FullDayTypeModel>, IExport, ITariscopeExportTable
    {
        public String[] ColumnHeaders = new String[] { "ID", "Day", "Description", "DayType", "EveryYear" };
        /// <summary>
        /// Indexed by a model's DayType value during export, so 1 gives "Workday" and 4 gives
        /// "Holiday"; index 0 maps to an empty string.
        /// </summary>
        public static string[] DayTypeStr = new string[] { "", "Workday", "Saturday", "Sunday", "Holiday" };

        /// <summary>
        /// Created on the first access to Value, so the style wrapper is built only when a table or
        /// cell style is first requested.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public DayTypesManager() : base("DayTypes") { }
        public override void InitColumns()
        {
            this.Columns = new Dictionary<string, bool>();            
        }
        /// <summary>
        /// Orders by the column named in SortColumnName, ascending when IsAsc is set; any other
        /// name, "ID" among them, returns the given list as it came.
        /// </summary>
        public override List<FullDayTypeModel> Sort(List<FullDayTypeModel> list)
        {
            switch (SortColumnName)
            {

                case "Day": return IsAsc ? list.OrderBy(item => item.Day).ToList() : list.OrderByDescending(item => item.Day).ToList();
                case "Description": return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
                case "DayType": return IsAsc ? list.OrderBy(item => item.DayType).ToList() : list.OrderByDescending(item => item.DayType).ToList();
                case "EveryYear": return IsAsc ? list.OrderBy(item => item.EveryYear).ToList() : list.OrderByDescending(item => item.EveryYear).ToList();
                default: return list;
            }
        }
        /// <summary>
        /// Copies each DAL record for the given ID and year into a new model, with DayDate becoming
        /// Day; the connection is disposed once the loop ends.
        /// </summary>
        public List<FullDayTypeModel> Load(int ID,int Year)
        {
            List<FullDayTypeModel> list = new List<FullDayTypeModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var item in new DateModifiers(con).Load(ID, Year))
                {
                    list.Add(new FullDayTypeModel { ID = item.ID, Description = item.Description, Day = item.DayDate, DayType = item.DayType, EveryYear = item.EveryYear });
                }
            }
            return list;
        }
   
        /// <summary>
        /// Keeps items whose description or short date text contains the search text, compared in
        /// lower case, so "MAR" keeps a description "March holiday". The date text follows the
        /// current culture's short date format. A blank search returns the input list itself,
        /// unfiltered.
        /// </summary>
        public List<FullDayTypeModel> Search(List<FullDayTypeModel> list, string Search)
        {
            if (String.IsNullOrWhiteSpace(Search)) return list;
            List<FullDayTypeModel> ls = new List<FullDayTypeModel>();
            foreach (var item in list)
            {
                bool descr = false, date=false;
                if (String.IsNullOrWhiteSpace(Search)) descr = true;
                else
                {
                    descr = item.Description.ToLower().Contains(Search.ToLower());
                    date = item.Day.ToShortDateString().ToLower().Contains(Search.ToLower());
                }
                if ((descr || date) == true) ls.Add(item);
            }
            return ls;
        }

        public bool Delete(int id)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return new DateModifiers(con).Delete(id);
            }
        }
        /// <summary>
        /// Reports success when the DAL's Add returns a value above zero; ID is passed through as
        /// the last argument.
        /// </summary>
        public bool Add(FullDayTypeModel fdtm, int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return new DateModifiers(con).Add(fdtm.Day, fdtm.EveryYear, fdtm.DayType, fdtm.Description, ID) > 0;
            }

        }
        /// <summary>
        /// Reads the stored record first and overwrites only description, date, type and yearly
        /// flag before saving, so any other stored field keeps its value.
        /// </summary>
        public bool Edit(FullDayTypeModel fdtm)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var tariscopeObj = new DateModifiers(con);
                var d = tariscopeObj.Details(fdtm.ID);
                d.Description = fdtm.Description;
                d.DayDate = fdtm.Day;
                d.DayType = fdtm.DayType;
                d.EveryYear = fdtm.EveryYear;
                return tariscopeObj.Save(d);
            }
        }
        public FullDayTypeModel Get(int id)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var d = new DateModifiers(con).Details(id);
                return new FullDayTypeModel() { ID = d.ID, Description = d.Description, Day = d.DayDate, DayType = d.DayType, EveryYear = d.EveryYear };
            }
        }

        #region Export

        /// <summary>
        /// Must be assigned before RowsCount or GetCellText is used, since both read it directly.
        /// </summary>
        public List<FullDayTypeModel> ForExport { get; set; }

        public ExportTo Format { get; set; }
        /// <summary>
        /// Matches the five entries of ColumnHeaders, which GetColumnName indexes by column number.
        /// </summary>
        public int ColumnsCount { get { return 5; } }

        public int RowsCount { get { return this.ForExport.Count; } }

        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(int);
                case 1: return typeof(DateTime);
                case 2: return typeof(string);
                case 3: return typeof(int);
                case 4: return typeof(bool);
                default: return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Excel output gets 160 per column, and every other format gets 200.
            return this.Format != ExportTo.Excel ? 200 : 160;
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

        /// <summary>
        /// Column 1 shows only day and month, so 5 March becomes "5.3" with no year; column 3 turns
        /// the DayType number into text through DayTypeStr, so 2 becomes "Saturday".
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return this.ForExport[row].ID.ToString() ?? "";
                case 1: return (this.ForExport[row].Day.Day + "." + this.ForExport[row].Day.Month) ?? "";
                case 2: return this.ForExport[row].Description ?? "";
                case 3: return DayTypeStr[this.ForExport[row].DayType] ?? "";
                case 4: return this.ForExport[row].EveryYear.ToString() ?? "";
                default: return "";
            }
        }

        
        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// A row of -1 gets the head style, and any other row gets the regular one.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row != -1)
            {
                return Style.Value.GetRegularStyle();
            }
            else
            {
                return Style.Value.GetHeadStyle();
            }
        }

        #endregion
    }
}
