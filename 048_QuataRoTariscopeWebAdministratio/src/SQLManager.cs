/*
 * Runs an SQL script typed by the user against the configured connection and serves one result for
 * export. GetQueries cuts the script into batches at lines holding only GO. Execute runs each
 * batch in order on one connection. It gathers server info messages and exception texts into one
 * message list and copies every result set that has columns into a shared DataSet. Unless
 * cancellation was requested, it then turns each table into a string array. SetCancelationToken
 * must run before Execute, since Execute reads CancelationToker and that call also resets the
 * counter used to name tables.
 */
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Managers.EventArgs;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class SQLManager : IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Counts result sets read since the last SetCancelationToken and gives each table a
        /// distinct name (TS_Table_1, TS_Table_2, ...). This matters because tables from several
        /// batches are copied into one DataSet, and a DataSet refuses two tables with the same
        /// name.
        /// </summary>
        private int TableNum = 0;
        public CancellationTokenSource CancelationToker { get; set; }

        /// <summary>
        /// Splits a script on GO separators. A separator is a line holding only GO, in any case,
        /// optionally surrounded by spaces or tabs; line breaks inside batches are kept.
        /// </summary>
        public List<string> GetQueries(string Data)
        {
            List<string> Queries = new List<string>();
            // In Multiline mode $ matches only before \n. On a "GO\r\n" line the \r would sit
            // between GO and $ and [ \t]* would not consume it, so that separator would be missed
            // without this step.
            Data = Data.Replace("\r\n", "\n");
            // GO counts as a separator only when it stands alone on its line, so text such as
            // "GOTO" or "good" is not split.
            Queries.AddRange(Regex.Split(Data, @"^[ \t]*GO[ \t]*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(q => !string.IsNullOrWhiteSpace(q)));
            // Whitespace-only pieces were dropped. For example, "SELECT 1\nGO\nSELECT 2\nGO\n"
            // splits into "SELECT 1\n", "\nSELECT 2\n" and "\n", which gives two queries. An empty
            // script gives an empty list.
            return Queries;   
        }
        public void SetCancelationToken()
        {
            // Table names restart at TS_Table_1 for each new run.
            TableNum = 0;
            CancelationToker = new CancellationTokenSource();
        }
        public void Cancel()
        {
            // The batch loop in Execute does not stop early. Batches that are still pending get
            // the cancelled token, their async calls fail, and the exception texts are added to
            // the messages.
            CancelationToker.Cancel();
        }
        public async Task<SQLEventArgs> Execute(List<string> Queries)
        {
            List<string> QueryMessages = new List<string>();
            List<string[,]> Tables = new List<string[,]>();
            using (var dataset = new DataSet())
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                // With this false, errors above severity 10 raise SqlException instead of arriving
                // as info messages. The catch below then records them, so each message appears
                // once.
                cn.FireInfoMessageEventOnUserErrors = false;
                // Collects PRINT output and low-severity messages in arrival order, mixed with
                // exception texts from every batch.
                cn.InfoMessage += new Microsoft.Data.SqlClient.SqlInfoMessageEventHandler((s,e)=> { QueryMessages.Add(e.Message); });
                foreach (string Query in Queries)
                {
                    using (var cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Query;
                        // Zero disables the timeout, so a long batch runs until it finishes or is
                        // cancelled.
                        cmd.CommandTimeout = 0;
                        // A failing batch records its message and the loop moves on to the next
                        // batch. Tables read by earlier batches stay in the result.
                        try
                        {
                            using (var re = await cmd.ExecuteReaderAsync(this.CancelationToker.Token))
                            {
                                var tabs = await this.ReadTablesAsync(re, this.CancelationToker.Token);
                                foreach(DataTable tab in tabs.Tables)
                                {
                                    // A statement that returns no rowset still yields one
                                    // zero-column table from ReadTablesAsync. Skipping such tables
                                    // means an UPDATE-only batch adds nothing.
                                    if(tab.Columns.Count > 0)
                                    {
                                        // A DataTable can belong to only one DataSet at a time,
                                        // and tab still belongs to tabs, so a copy is added
                                        // instead.
                                        var d = tab.Copy();
                                        dataset.Tables.Add(d);
                                    }
                                }
                            }
                        }
                        catch(Exception e)
                        {
                            QueryMessages.Add(e.Message);
                        }
                    }
                }
                // When cancelled, the tables read so far are discarded and only the messages come
                // back, with the cancelled flag set.
                if(!this.CancelationToker.IsCancellationRequested)
                {
                    foreach (DataTable tab in dataset.Tables)
                    {
                        Tables.Add(tab.DataTableToArray());
                    }
                }
                return new SQLEventArgs(QueryMessages, Tables, this.CancelationToker.IsCancellationRequested);
            }
        }
        /// <summary>
        /// Walks every result set of the reader through NextResultAsync and builds one DataTable
        /// per set, using the reader's column names. An unnamed column such as in "SELECT 1, 2"
        /// gets the empty name, which the collection replaces with a default name. A repeated name
        /// throws, and Execute records that as a message.
        /// </summary>
        private async Task<DataSet> ReadTablesAsync(Microsoft.Data.SqlClient.SqlDataReader reader, CancellationToken cancellationToken)
        {
            DataSet result = new DataSet();
            do
            {
                DataTable dt = new DataTable();
                TableNum++;
                dt.TableName = $"TS_Table_{TableNum}";
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    dt.Columns.Add(reader.GetName(i));
                }

                while (await reader.ReadAsync(cancellationToken))
                {
                    // The row is filled on a pool thread. Each row is awaited before the next
                    // ReadAsync call, so the reader is never used by two calls at once.
                    var row = await Task.Run(() =>
                    {
                        DataRow r = dt.NewRow();
                        for (int i = 0; i < dt.Columns.Count; i++)
                        {
                            r[i] = reader[i];
                        }
                        return r;
                    });
                    dt.Rows.Add(row);
                }
                result.Tables.Add(dt);
            }
            while (await reader.NextResultAsync(cancellationToken));
            
            return result;
        }
        #region Export
        /// <summary>
        /// ForExport must be set before the counts or GetCellText are read, for example from
        /// ConvertToExportData. ColumnsCount takes the width of the first row.
        /// </summary>
        public ExportTo Format { get; set; }
        public Lazy<ExportStyleWraper> Style { get; set; }
        public List<List<string>> ForExport { get; set; }
        public int ColumnsCount
        {
            get
            {
                if (this.ForExport.Count != 0)
                {
                    return this.ForExport[0].Count;
                }
                return 0;
            }
        }

        public int RowsCount => this.ForExport.Count;

        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            // No separate header exists here: the names are empty and the header height is 0. Row
            // 0 of the data is styled as the head in GetCellStyle.
            return "";
        }

        public int GetColumnWidth(int column)
        {
            return 200;
        }
        public int GetColumnHeadersHeight()
        {
            return 0;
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
            return this.ForExport[row][column];
        }

        public ExportStyle GetTableStyle()
        {
            return this.Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            if(row == 0)
            {
                return this.Style.Value.GetHeadStyle();
            }
            return this.Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Copies the rectangular array row by row. A 3×2 array gives three lists of two strings
        /// each. A zero-row array gives an empty list, so ColumnsCount is then 0.
        /// </summary>
        public List<List<string>> ConvertToExportData(string[,] table)
        {
            List<List<string>> forExport = new List<List<string>>();
            for (int i = 0; i < table.GetLength(0); i++)
            {
                List<string> toAdd = new List<string>();
                for (int j = 0; j < table.GetLength(1); j++)
                {
                    toAdd.Add(table[i, j]);
                }
                forExport.Add(toAdd);
            }
            return forExport;
        }
        #endregion
    }
}
