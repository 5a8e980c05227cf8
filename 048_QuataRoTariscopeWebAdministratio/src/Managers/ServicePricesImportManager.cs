using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Settings;
using static QuataRo.Tariscope.Syncronization.modImportHelpers;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers
{
    /// <summary>
    /// This class represents business logic with an import of service prices
    /// </summary>
    public class ServicePricesImportManager
    {

        public int Loaded { get; set; }
        public string DateFormat { get; set; }

        /// <summary>
        /// File type to import (xlsx, xls, csv, txt)
        /// </summary>
        public ImportFileType FileType { get; private set; }
        /// <summary>
        /// Path to file on server
        /// </summary>
        public string FilePath { get; private set; }
        /// <summary>
        /// Table name to import
        /// </summary>
        public string Table { get; private set; }
        /// <summary>
        /// List of filds on server side which we want to fill\import
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Service ID", "Price", "From date" };
        /// <summary>
        /// List of columns on a client side which is choosed by import file insight structure
        /// </summary>
        public List<string> Columns { get; private set; }

        /// <summary>
        /// Fields match list. Table helper between request object and server fields
        /// </summary>
        public List<FieldMatch> FieldMatchList { get; private set; }

        /// <summary>
        /// Method converts string type from incoming request to ImportFileType enum and assignes to variable FileType
        /// </summary>
        /// <param name="type">type string</param>
        public void SetFileType(string type)
        {
            // Any unknown or null type maps to Nothing rather than throwing.
            switch (type)
            {
                case "xls":
                    FileType = ImportFileType.Excel;
                    break;
                case "xlsx":
                    FileType = ImportFileType.Excel2007;
                    break;
                case "csv":
                    FileType = ImportFileType.CSVText;
                    break;
                case "txt":
                    FileType = ImportFileType.TabText;
                    break;
                default:
                    FileType = ImportFileType.None;
                    break;
            }
        }

        /// <summary>
        /// Method reads table names from documents. Notice that for csv and txt types will be just one name of file, 
        /// because they always have just one table (fist page of excel file is equal to csv or txt format). For xlsx and xls there 
        /// will be considered quantity of tables which is equal to quantity of sheets in document.
        /// </summary>
        /// <param name="path">Path to file which is located on server</param>
        /// <returns></returns>
        public List<string> GetTablesName(string path)
        {
            FilePath = path;
            return GetTables(FileType, FilePath);
        }

        /// <summary>
        /// Method reads the first rows from the document and than return the whole model
        /// </summary>
        /// <param name="table">Table name to read</param>
        /// <returns></returns>
        public string[,] PreloadFile(string table)
        {
            Table = table;
            // Only a few rows are loaded, enough for a preview grid.
            var dt = GetDataTable(FileType, FilePath, Table, 3);
            return dt.DataTableToArray();
        }

        /// <summary>
        /// The method works two way. First returns a whole header table with header items. Every item should match the next rule:
        /// a value in any case has to be equal to value in DestinationField, 
        /// or description from ColumnHeaders for each field, or synonim.
        /// The second way is to return key attributes of columns from this header table. 
        /// Particularly if it matches to Destination file and confirms the rule column will convert from string to digit key.
        /// </summary>
        /// <returns></returns>
        public int[] TryDetectColumns()
        {
            Columns = new List<string>();
            //get headers array byre first line of document
            var dataTable = GetDataTable(FileType, FilePath, Table, 0);
            foreach (DataColumn dataColumn in dataTable.Columns)
            {
                if (!string.IsNullOrWhiteSpace(dataColumn.ColumnName))
                    Columns.Add(dataColumn.ColumnName);
            }

            //create array type of int
            var numericColumns = new int[FieldMatchList.Count];
            int counter = 0;
            foreach (var field in FieldMatchList)
            {
                //Try to take values from different ways
                if (Columns.Find(x => x == field.DestinationDescription) != null)
                    field.SourceField = field.DestinationDescription;
                else if (Columns.Find(x => x == field.DestinationField) != null)
                    field.SourceField = field.DestinationField;
                else if (Columns.Find(x => x == field.Synonym) != null)
                    field.SourceField = field.Synonym;
                numericColumns[counter] = (string.IsNullOrWhiteSpace(field.SourceField))
                    ? -1
                    : Columns.IndexOf(field.SourceField);
                counter++;
            }
            return numericColumns;
        }

        /// <summary>
        /// Method creates default fields match list. Table helper between request object and server fields
        /// </summary>
        public void BuildMatchList()
        {
            // The descriptions are taken from ColumnHeaders, which the import switch compares
            // against. Renaming a header without changing the switch silently drops that column.
            FieldMatchList = new List<FieldMatch>()
            {
                new FieldMatch
                {
                    DestinationField = "Service ID",
                    Synonym = "ServiceID",
                    DestinationDescription = ColumnHeaders[0]
                },
                new FieldMatch
                {
                    DestinationField = "Price",
                    Synonym = "Price",
                    DestinationDescription = ColumnHeaders[1]
                },
                new FieldMatch
                {
                    DestinationField = "From date",
                    Synonym = "From",
                    DestinationDescription = ColumnHeaders[2]
                }
            };
        }

        /// <summary>
        /// Method gets string values which represents appropriative columns in document
        /// </summary>
        /// <param name="matches">matches string</param>
        public bool SetMatches(string matches)
        {
            try
            {
                // Each entry is a column index or "null". Example: "2,null,0" maps Service ID to
                // Columns[2], leaves Price unmapped and maps From date to Columns[0].
                string[] arrMatch = matches.Split(',');
                int[] convMatch = new int[arrMatch.Length];
                for (int i = 0; i < arrMatch.Length; i++)
                {
                    if (arrMatch[i] != "null")
                    {
                        // Text that does not parse leaves the field unmapped, as "null" does.
                        if (!int.TryParse(arrMatch[i], out convMatch[i]))
                            convMatch[i] = -1;
                    }
                    else
                    {
                        convMatch[i] = -1;
                    }
                }
                for (int i = 0; i < convMatch.Length; i++)
                {
                    // This needs TryDetectColumns to have filled Columns. An out-of-range index,
                    // or more entries than match fields, throws and returns false, and fields
                    // already assigned stay assigned.
                    FieldMatchList[i].SourceField = (convMatch[i] != -1) ? Columns[convMatch[i]] : null;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Read the first date which is in 'From date' column 
        /// </summary>
        /// <returns></returns>
        public string GetFirstDateFromFile()
        {
            var dataTable = GetDataTable(FileType, FilePath, Table, 1);
            foreach (DataRow dataRow in dataTable.Rows)
            {
                for (int i = 0; i < dataRow.ItemArray.Length; i++)
                {
                    string matchItem = FieldMatchList.FirstOrDefault(x => x.SourceField == dataTable.Columns[i].ColumnName)
                        ?.DestinationDescription;
                    if (!string.IsNullOrWhiteSpace(matchItem))
                    {
                        // Compares against the literal header text, so it depends on
                        // ColumnHeaders[2] staying "From date".
                        if (matchItem == "From date")
                        {
                            return dataRow.ItemArray[i].ToString();
                        }
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Import. Inserting price data to server
        /// </summary>
        public void InsertNewServicePrices()
        {
            // One item is reused across rows until a row is accepted. A row with an error leaves
            // its values in the item, and a later valid row overwrites them field by field, so a
            // field the later row has no column for keeps its old value.
            var serviceHistoryItem = new ServiceHistoryItem();
            var serviceHistoryItemList = new List<ServiceHistoryItem>();

            var dataTable = GetDataTable(FileType, FilePath, Table, 0);
            var hasErrors = false;
            foreach (DataRow dataRow in dataTable.Rows)
            {
                hasErrors = false;
                for (int i = 0; i < dataRow.ItemArray.Length; i++)
                {
                    string matchItem = FieldMatchList.FirstOrDefault(x => x.SourceField == dataTable.Columns[i].ColumnName)
                        ?.DestinationDescription;
                    if (!string.IsNullOrWhiteSpace(matchItem))
                    {
                        switch (matchItem)
                        {
                            case "Service ID":
                                int serviceIdInt;
                                if (int.TryParse(dataRow.ItemArray[i].ToString(), out serviceIdInt))
                                {
                                    serviceHistoryItem.ServiceID = serviceIdInt;
                                }
                                else
                                {
                                    //invalid service ID
                                    hasErrors = true;
                                }
                                break;
                            case "Price":
                                string priceStr = dataRow.ItemArray[i].ToString();
                                // Trailing characters that are not digits are stripped, so "12.50
                                // USD" becomes "12.50". A value with no digits becomes empty and
                                // is rejected.
                                for (int k = priceStr.Length - 1; k >= 0; k--)
                                {
                                    if (!int.TryParse(priceStr.Substring(k, 1), out int n))
                                    {
                                        priceStr = priceStr.Substring(0, k);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }
                                decimal priceInt;
                                // Uses the current culture, so the decimal separator depends on
                                // server settings.
                                if (decimal.TryParse(priceStr, out priceInt))
                                {
                                    serviceHistoryItem.FeeAmount = priceInt;
                                }
                                else
                                {
                                    //invalid value of price
                                    hasErrors = true;
                                }
                                break;
                            case "From date":
                                if (TryParseDate(dataRow.ItemArray[i], DateFormat, out DateTime fromDateDT))
                                {
                                    serviceHistoryItem.FromDate = fromDateDT;
                                }
                                else
                                {
                                    //invalid date
                                    hasErrors = true;
                                }
                                break;

                            default:
                                break;
                        }
                    }
                    else
                        continue;
                    // The first bad field stops reading the row, and the row is skipped.
                    if (hasErrors)
                        break;
                }
                if (!hasErrors)
                {
                    serviceHistoryItemList.Add(serviceHistoryItem);
                    serviceHistoryItem = new ServiceHistoryItem();
                }
            }


            Logger.Info(String.Format("{0} prices will be imported into the database", serviceHistoryItemList.Count));
            foreach (ServiceHistoryItem serviceHistoryItemToUpdate in serviceHistoryItemList)
            {
                // Each price is its own call with its own connection, so one failure is logged and
                // the rest still import.
                try
                {
                    using (SqlConnection db = TariscopeSettings.Connection.GetConnection())
                    using (SqlCommand cmd = new SqlCommand("ab_mc_servicehistoryadd", db) { CommandType = CommandType.StoredProcedure })
                    {
                        cmd.Parameters.Add(new SqlParameter("@serviceid", serviceHistoryItemToUpdate.ServiceID));
                        cmd.Parameters.Add(new SqlParameter("@feeamount", serviceHistoryItemToUpdate.FeeAmount));
                        cmd.Parameters.Add(new SqlParameter("@fromdate", serviceHistoryItemToUpdate.FromDate));
                        cmd.ExecuteNonQuery();
                    }
                    Logger.Info(String.Format("Information about a new price of service with ID = {0} was imported", serviceHistoryItemToUpdate.ServiceID));

                }
                catch (Exception e)
                {
                    Logger.Info(String.Format("An error occured when the the price of the service with ID = {0} was added. Error: {1}", serviceHistoryItemToUpdate.ServiceID, e));
                }
            }
        }
    }
}
