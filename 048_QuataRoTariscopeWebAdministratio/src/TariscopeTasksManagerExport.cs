/*
 * Presents the task rows held in ForExport as a 15-column table for the export layer, one row per
 * task. Column indices 0–14 line up with ColumnHeaders and with the Columns keys, so GetCellType,
 * GetCellText and GetColumnName must keep that order. Visibility comes from GetTableColumns, and
 * styles come from the lazily created Style wrapper, where row -1 denotes the header.
 */
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public partial class TariscopeTasksManager : IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Must be assigned before export; RowsCount and GetCellText index it directly.
        /// </summary>
        public List<TariscopeTaskModel> ForExport { get; set; }
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public ExportTo Format { get; set; }
        /// <summary>
        /// Fixed at the fifteen exported columns; ColumnHeaders[15] and [16] are filter labels, not
        /// columns.
        /// </summary>
        public int ColumnsCount => 15;
        public int RowsCount => ForExport.Count;

        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(string);
                case 1: return typeof(DateTime);
                case 2: return typeof(string);
                case 3: return typeof(TaskPeriodEnum);
                case 4: return typeof(TaskActionEnum);
                case 5: return typeof(string);
                case 6: return typeof(string);
                case 7: return typeof(DateTime);
                case 8: return typeof(string);
                case 9: return typeof(TaskStatusEnum);
                case 10: return typeof(string);
                case 11: return typeof(string);
                case 12: return typeof(bool);
                case 13: return typeof(string);
                case 14: return typeof(int);

                default: return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        /// <summary>
        /// Non-Excel formats use a fixed 150 per column. Excel shares 800 among the visible columns
        /// with integer division; for example, 7 visible columns give 800 / 7 = 114 each.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            if (Format != ExportTo.Excel)
            {
                return 150;
            }
            else
            {
                return 800 / GetTableColumns().Count(x => x);
            }
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        /// <summary>
        /// The column index is used directly as an index into GetTableColumns' list.
        /// </summary>
        public bool GetColumnVisible(int column)
        {
            return GetTableColumns()[column];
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
        /// Dates are formatted with the current culture's default DateTime.ToString. The ?? "" only
        /// matters for string properties, because the enum, bool and int values are converted by
        /// ToString.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return ForExport[row].Name ?? "";//name
                case 1:
                    return ForExport[row].NextDate?.ToString() ?? "";//"nextd"
                case 2:
                    return ForExport[row].Description ?? "";//"desc"
                case 3:
                    return ForExport[row].Period.ToString() ?? "";//"period"
                case 4:
                    return ForExport[row].ActionType.ToString() ?? "";//"action"
                case 5:
                    return ForExport[row].FilterName ?? "";//"filter"
                case 6:
                    return ForExport[row].ReportName ?? "";//"report"
                case 7:
                    return ForExport[row].LastDate?.ToString() ?? "";//"lastd"
                case 8:
                    return ForExport[row].LastResult ?? "";//"lastr"
                case 9:
                    return ForExport[row].Status.ToString() ?? "";//"status"
                case 10:
                    return ForExport[row].FilePath ?? "";//"file"
                case 11:
                    return ForExport[row].FileMask ?? "";//"mask"
                case 12:
                    return ForExport[row].SendMail.ToString() ?? "";//"send"
                case 13:
                    return ForExport[row].Email ?? "";//"email"
                case 14:
                    return ForExport[row].ID.ToString() ?? "";//"id"
                default: return "";
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// The export layer asks for the header row's style with row -1; every data cell gets the
        /// regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            //Table Head with index = -1
            if (row == -1)
            {
                return Style.Value.GetHeadStyle();
            }

            return Style.Value.GetRegularStyle();
        }
    }
}
