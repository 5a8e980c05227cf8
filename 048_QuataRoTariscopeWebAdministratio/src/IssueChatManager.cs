/*
 * Exports the messages of one issue as a three-column table of date, author and text. GetChat
 * reads the messages through the Issues data layer, and the caller puts that list into ForExport
 * before the export runs, because RowsCount and GetCellText read only from it. Every cell is plain
 * text, and all rows and columns are visible. Row -1 stands for the header in GetCellStyle.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// Export of one issue's chat: date, author and text of each message.
    /// </summary>
    public class IssueChatManager : IExport, ITariscopeExportTable
    {
        public string[] ColumnHeaders = new string[] { "Date", "Author", "Message" };

        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ExportTo Format { get; set; }

        public List<IssueMessage> ForExport { get; set; }

        public List<IssueMessage> GetChat(int IssueID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Issues.Instance(conn).LoadMessages(IssueID, -1);
            }
        }

        public int ColumnsCount => ColumnHeaders.Length;

        public int RowsCount => ForExport.Count;

        public Type GetCellType(int row, int column) => typeof(string);

        public string GetColumnName(int column) => ColumnHeaders[column];

        /// <summary>
        /// The message column (2) is twice as wide as the date and author columns: 400 against 200.
        /// </summary>
        public int GetColumnWidth(int column) => column == 2 ? 400 : 200;

        public int GetColumnHeadersHeight() => 30;

        public bool GetColumnVisible(int column) => true;

        public bool GetRowVisible(int row) => true;

        public int GetRowHeight(int row) => 20;

        public string GetCellText(int row, int column)
        {
            var message = ForExport[row];
            switch (column)
            {
                case 0:
                    return message.RecDate.ToString();
                case 1:
                    // A subscriber's message shows the subscriber's number as its author.
                    // Otherwise the user's ID is shown, or an empty cell if there is neither.
                    return message.AbonentID.HasValue ? message.AbonentID.Value.ToString() : message.UserID ?? "";
                case 2:
                    return message.Message ?? "";
            }
            return string.Empty;
        }

        public ExportStyle GetTableStyle() => Style.Value.GetRegularStyle();

        public ExportStyle GetCellStyle(int row, int column) => row == -1 ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
    }
}
