/*
 * Imports one-time service charges from an Excel, Access or tab-text file into the database. The
 * calls go in order: SetFileType picks the reader from the extension, GetTablesName stores the
 * path, PreloadFile stores the chosen table, TryDetectColumns reads its headers and proposes a
 * column for each target field, and SetMatches lets the caller override those choices. Every later
 * read goes through modImportHelpers with the stored FileType, FilePath and Table. The matches in
 * FieldMatchList decide which column feeds the account, date and sum of each charge that
 * SaveOneTimeServiceCharging saves.
 */
using System;
using System.Collections.Generic;
using System.Data;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.DAL;
using System.Linq;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class AccountsImportManager
    {
        /// <summary>
        /// Entry i becomes the description of target field i in BuildMatchList.
        /// GetFirstDateFromFile and SaveOneTimeServiceCharging compare descriptions against the
        /// literal names, so if an entry is changed, the columns matched to that field are ignored.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Personal account", "Billing date", "Charged sum" };
        public int Loaded { get; set; }
        public int TotalPayments { get; set; }
        /// <summary>
        /// Format passed to the date parser for the billing date column; set it before saving.
        /// </summary>
        public string DateFormat { get; set; }

        public modImportHelpers.ImportFileType FileType { get; private set; }
        public string FilePath { get; private set; }
        public string Table { get; private set; }
        /// <summary>
        /// Header names in file order, with blank names dropped. The integers returned by
        /// TryDetectColumns and accepted by SetMatches are indexes into this list.
        /// </summary>
        public List<string> Columns { get; private set; }
        /// <summary>
        /// Holds one entry per target field, in the order account, date, sum. Entry i pairs with
        /// position i of the option arrays.
        /// </summary>
        public List<FieldMatch> FieldMatchList { get; private set; }

        /// <summary>
        /// Matches the bare extension case-sensitively, so "XLS" or ".xls" falls to None. Both csv
        /// and txt are read as tab text.
        /// </summary>
        public void SetFileType(string type)
        {
            switch (type)
            {
                case "xls":
                    FileType = modImportHelpers.ImportFileType.Excel;
                    break;
                case "xlsx":
                    FileType = modImportHelpers.ImportFileType.Excel2007;
                    break;
                case "mdb":
                    FileType = modImportHelpers.ImportFileType.Access;
                    break;
                case "accdb":
                    FileType = modImportHelpers.ImportFileType.Access2007;
                    break;
                case "csv":
                    FileType = modImportHelpers.ImportFileType.TabText;
                    break;
                case "txt":
                    FileType = modImportHelpers.ImportFileType.TabText;
                    break;
                default:
                    FileType = modImportHelpers.ImportFileType.None;
                    break;
            }
        }

        public List<string> GetTablesName(string path)
        {
            // The stored path is reused by every later read, so this must run before PreloadFile
            // and the detection steps.
            FilePath = path;
            return modImportHelpers.GetTables(FileType, FilePath);
        }
        public string[,] PreloadFile(string table)
        {
            Table = table;
            // Passes 3 as the last argument, while the full reads below pass 0. The rows that come
            // back are returned as a two-dimensional string array.
            return modImportHelpers.GetDataTable(FileType, FilePath, Table, 3).DataTableToArray();
        }
        public int[] TryDetectColumns()
        {
            Columns = new List<string>();
            DataTable data = modImportHelpers.GetDataTable(FileType, FilePath, Table, 0);
            foreach (DataColumn column in data.Columns)
            {
                if (!string.IsNullOrWhiteSpace(column.ColumnName))
                {
                    Columns.Add(column.ColumnName);
                }
            }
            // Builds fresh entries, so matches from an earlier call are discarded.
            BuildMatchList();
            var options = new int[FieldMatchList.Count];
            int i = 0;
            foreach (var item in FieldMatchList)
            {
                // Tries the description first, then the field name, then the synonym. Example:
                // headers "PAccount", "Billing date", "Sum" give options 0, 1, 2, found by
                // synonym, description and synonym.
                if (Columns.Find(x => x == item.DestinationDescription) != null)
                {
                    item.SourceField = item.DestinationDescription;
                }
                else if (Columns.Find(x => x == item.DestinationField) != null)
                {
                    item.SourceField = item.DestinationField;
                }
                else if (Columns.Find(x => x == item.Synonym) != null)
                {
                    item.SourceField = item.Synonym;
                }
                // An unmatched field keeps a null SourceField and reports -1. With duplicate
                // header names, IndexOf gives the first position.
                options[i] = string.IsNullOrWhiteSpace(item.SourceField) ? -1 : Columns.IndexOf(item.SourceField);
                i++;
            }
            return options;
        }
        public void BuildMatchList()
        {
            FieldMatchList = new List<FieldMatch>()
            {
                new FieldMatch() { DestinationField = "Personal account", Synonym = "PAccount", DestinationDescription = ColumnHeaders[0] },
                new FieldMatch() { DestinationField = "Billing date", Synonym = "BDate", DestinationDescription = ColumnHeaders[1] },
                new FieldMatch() { DestinationField = "Charged sum", Synonym = "Sum", DestinationDescription = ColumnHeaders[2] },
            };
        }

        public bool SetMatches(string matches)
        {
            try
            {
                // Expects comma-separated indexes such as "2,-1,0": the account takes Columns[2],
                // the date is cleared and the sum takes Columns[0]. With fewer entries than
                // fields, the rest keep their earlier match. A null string throws and returns
                // false, and fields set before an exception stay set.
                var options = matches.Split(',');
                var matchesArr = new int[options.Length];
                for (int i = 0; i < options.Length; i++)
                {
                    if (!int.TryParse(options[i], out matchesArr[i]))
                        matchesArr[i] = -1;
                }
                for (int i = 0; i < matchesArr.Length; i++)
                {
                    // Indexes refer to Columns, so TryDetectColumns must run first. An index out
                    // of range or more entries than fields throws, and false is returned. An entry
                    // that does not parse leaves the field unmatched.
                    FieldMatchList[i].SourceField = matchesArr[i] != -1 ? Columns[matchesArr[i]] : null;
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        public string GetFirstDateFromFile()
        {
            // Passes 1 as the last argument. Scans rows in order and returns the text of the first
            // cell whose column is matched to the billing date, or an empty string when there is
            // no row or no such column.
            var table = modImportHelpers.GetDataTable(FileType, FilePath, Table, 1);
            foreach (DataRow row in table.Rows)
            {
                for (int i = 0; i < row.ItemArray.Length; i++)
                {
                    var destDescription = FieldMatchList.FirstOrDefault(x => x.SourceField == table.Columns[i].ColumnName)?.DestinationDescription;
                    if (!string.IsNullOrWhiteSpace(destDescription) && destDescription == "Billing date")
                    {
                        return row.ItemArray[i].ToString();
                    }
                }
            }
            return string.Empty;
        }

        public void SaveOneTimeServiceCharging(int serviceID)
        {
            var item = new AccountItem();
            var result = new List<AccountItem>();
            // The whole table is turned into items before any insert. A sum cell that
            // Convert.ToDecimal cannot convert, such as an empty cell or non-numeric text, throws
            // out of the method with nothing saved.
            var data = modImportHelpers.GetDataTable(FileType, FilePath, Table, 0);
            bool hasNoAbonent = false;
            foreach (DataRow row in data.Rows)
            {
                for (int i = 0; i < row.ItemArray.Length; i++)
                {
                    // Columns not matched to any field give a null description and fall to
                    // default.
                    var destDescription = FieldMatchList.FirstOrDefault(x => x.SourceField == data.Columns[i].ColumnName)?.DestinationDescription;
                    switch (destDescription)
                    {
                        case "Personal account":
                            var accountManager = new Account();
                            item.AbonentID = accountManager.GetAbonentID(row.ItemArray[i].ToString());
                            // An account that GetAbonentID resolves to 0 stops reading this row,
                            // and the outer check then ends the row loop. That row and every later
                            // row are dropped, while earlier rows are still saved.
                            if (item.AbonentID == 0) hasNoAbonent = true;
                            break;
                        case "Billing date":
                            DateTime dateFromFile;
                            // The parser's return value is not checked; RecDate takes whatever the
                            // out value holds.
                            modImportHelpers.TryParseDate(row.ItemArray[i], DateFormat, out dateFromFile);
                            item.RecDate = dateFromFile;
                            break;
                        case "Charged sum":
                            item.Charge = Convert.ToDecimal(row.ItemArray[i]);
                            break;
                        case "Number of services":
                            break;
                        default:
                            break;
                    }
                    if (hasNoAbonent) break;
                }
                if (hasNoAbonent) break;
                result.Add(item);
                // A new item for each row keeps the rows from sharing one object in result.
                item = new AccountItem();
            }

            foreach (var ap in result)
            {
                try
                {
                    //Insert data to database
                    using (var connection = TariscopeSettings.Connection.GetConnection())
                    {
                        // Each item gets its own connection and one call of the stored procedure,
                        // with a usage of 1 and an empty description.
                        var command = new SqlCommand("ab_accounts_addcustomservice", connection);
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(new SqlParameter("@abonentid", ap.AbonentID));
                        command.Parameters.Add(new SqlParameter("@recdate", ap.RecDate));
                        command.Parameters.Add(new SqlParameter("@serviceid", serviceID));
                        command.Parameters.Add(new SqlParameter("@amount", ap.Charge));
                        command.Parameters.Add(new SqlParameter("@svc_usage", 1));
                        command.Parameters.Add(new SqlParameter("@description", ""));
                        command.ExecuteNonQuery();
                    }
                    global::Logger.Info(string.Format(String.Format("One-time service with ID = {0} has charged for customer ID = {1}",
                        serviceID, ap.AbonentID)));
                }
                catch (Exception exc)
                {
                    // A failure is logged and the loop moves on, so one failing item does not stop
                    // the remaining inserts.
                    global::Logger.Info(string.Format(String.Format("An error has occured when charging one-time service with ID = {0} was executed for customer with ID = {1}",
                          serviceID, ap.AbonentID), exc));
                }
            }
        }
    }
}
