/*
 * Prepares lists of IssueType records for a web grid and for table export, in the same shape as
 * the Issue manager. Sort orders a caller's list by the sort column and direction inherited from
 * CookieBase. The ITariscopeExportTable getters read ForExport row by row, so that list must be
 * assigned before counts or cells are requested. The name passed to CookieBase is the same string
 * the Issue manager passes.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Services;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class IssueTypeStoreDataManager : CookieBase<IssueType>, IExport, QuataRo.Shared.Export.ITariscopeExportTable
    {
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// The headers put Name first and ID last. GetCellText and GetCellType follow the same six
        /// positions, matching ColumnsCount.
        /// </summary>
        public string[] ColumnNames = { "Name", "Description", "Use attachemnt", "Attachment size MB", "User ID", "ID" };



        public IssueTypeStoreDataManager() : base("IssueStoreData") { }


        #region Filte and sort

        /// <summary>
        /// Starts with an empty dictionary, so no per-column settings are defined.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }


        /// <summary>
        /// The sort keys are property names such as "UseAttachments", not the header text. No text
        /// Search is defined for this type.
        /// </summary>
        public override List<IssueType> Sort(List<IssueType> list)
        {

            switch (SortColumnName)
            {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
                case "Name":
                    return IsAsc ? list.OrderBy(item => item.Name).ToList() : list.OrderByDescending(item => item.Name).ToList();
                case "Description":
                    return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
                case "UseAttachments":
                    // When ascending, false sorts before true.
                    return IsAsc ? list.OrderBy(item => item.UseAttachments).ToList() : list.OrderByDescending(item => item.UseAttachments).ToList();
                case "AttachmentSizeMB":
                    return IsAsc ? list.OrderBy(item => item.AttachmentSizeMB).ToList() : list.OrderByDescending(item => item.AttachmentSizeMB).ToList();
                case "UserID":
                    return IsAsc ? list.OrderBy(item => item.UserID).ToList() : list.OrderByDescending(item => item.UserID).ToList();
                // Any other name, including null, returns the input list itself unsorted.
                default:
                    return list;

            }

        }

        #endregion

        #region Export

        public List<IssueType> ForExport { get; set; }

        public ExportTo Format { get; set; }

        public int ColumnsCount => 6;

        /// <summary>
        /// Throws NullReferenceException while ForExport is still null.
        /// </summary>
        public int RowsCount => ForExport.Count;

        public QuataRo.Shared.Export.ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 is the header row and gets the head style.
            if (row == -1)
                return Style.Value.GetHeadStyle();

            return Style.Value.GetRegularStyle();
        }

        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                // A null Name, Description or UserID becomes an empty string, so every cell yields
                // text.
                case 0: return ForExport[row].Name == null ? "" : ForExport[row].Name;
                case 1: return ForExport[row].Description == null ? "" : ForExport[row].Description;
                case 2: return ForExport[row].UseAttachments.ToString();
                case 3: return ForExport[row].AttachmentSizeMB.ToString();
                case 4: return ForExport[row].UserID == null ? "" : ForExport[row].UserID;
                case 5: return ForExport[row].ID.ToString();
                default: return string.Empty;
            }
        }

        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(string); // Name
                case 1: return typeof(string); // Description
                case 2: return typeof(bool); // UseAttachments
                case 3: return typeof(int); // AttachmentSizeMB
                case 4: return typeof(string);
                case 5: return typeof(int);

                default: return typeof(string);
            }
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public string GetColumnName(int column)
        {
            // An index past 5 throws IndexOutOfRangeException here, whereas GetCellType and
            // GetCellText fall back to string and empty text.
            return ColumnNames[column];
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public int GetColumnWidth(int column)
        {
            // Six columns at 133 each span 798 units for Excel, close to the Issue table's 800.
            // Other formats use 250 each, 1500 in total.
            return Format == ExportTo.Excel ? 133 : 250;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public QuataRo.Shared.Export.ExportStyle GetTableStyle()
        {
            // The style is built on first access through the Lazy Style property, and the whole
            // table uses the regular style.
            return Style.Value.GetRegularStyle();
        }

        #endregion
    }
}
