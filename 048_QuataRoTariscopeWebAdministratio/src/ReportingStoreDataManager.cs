/*
 * Adapts a list of report entries (name and file name) for sorting on screen and for table export.
 * The class builds on a cookie-backed base keyed "ReportingStoreData" and sorts lists by the
 * chosen column and direction. It also exposes ForExport row by row through the export interfaces,
 * with fixed sizes and styles. ForExport must be set before RowsCount or any cell text is read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ReportingStoreDataManager : CookieBase<LightReportModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Indexed by column number, so only 0 and 1 are valid, matching ColumnsCount.
        /// </summary>
        public string[] Headers = { "Name", "File name"};

        /// <summary>
        /// The style wrapper is created on first use by GetTableStyle or GetCellStyle.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ReportingStoreDataManager() 
            : base("ReportingStoreData")
        {
        }

        public override List<LightReportModel> Sort(List<LightReportModel> list)
        {
            // Any other column name, including null, falls through and returns the same list
            // instance unsorted.
            switch (SortColumnName) {

                case nameof(LightReportModel.Name):
                    return IsAsc ? list.OrderBy(item => item.Name).ToList() : list.OrderByDescending(item => item.Name).ToList();
                case nameof(LightReportModel.FileName):
                    return IsAsc ? list.OrderBy(item => item.FileName).ToList() : list.OrderByDescending(item => item.FileName).ToList();
            }

            return list;
        }


        public List<LightReportModel> ForExport { get; set; }

       

        public override void InitColumns()
        {
            // Columns is reset to an empty dictionary, so no per-column visibility is kept.
            Columns = new Dictionary<string, bool>();
        }

        #region IExport implementation
        
        public ExportTo Format { get; set; }
        
        public int ColumnsCount { get { return 2; } }
        
        public int RowsCount { get { return ForExport.Count; } }
        
        public Type GetCellType(int row, int column)
        {
            // Columns 0 and 1 report string; only index 2 reports DateTime.
            return column == 2 ? typeof(DateTime) : typeof(string);
        }

        public string GetColumnName(int column)
        {
            return Headers[column];
        }

        public int GetColumnWidth(int column)
        {
            return 250;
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
                // Null values become empty strings, so exported cells never carry null.
                case 0: return ForExport[row].Name ?? "";
                case 1: return ForExport[row].FileName ?? "";
            }
            return string.Empty;
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 is the header row and gets the head style, while every data row gets the
            // regular style.
            return row == -1 ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        }

        
        #endregion
    }
}
