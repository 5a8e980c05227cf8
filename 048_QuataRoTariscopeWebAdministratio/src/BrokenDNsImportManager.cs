/*
 * Imports broken-DN records from a spreadsheet, Access database or text file into the database,
 * and the calls must come in order. SetFileType picks the reader from the extension, GetTablesName
 * stores the path, and PreloadFile stores the table and returns a preview. BuildMatchList then
 * creates the four target fields, TryDetectColumns reads the source headers into Columns and
 * guesses a mapping, and SetMatches may replace that mapping with the user's choice.
 * InsertBrokenDNs reads every row through FieldMatchList, resolves each DN to its ID for the given
 * PBX, checks the dates, and passes the accepted records to a stored procedure one by one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.Syncronization;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class BrokenDNsImportManager
    {
        /// <summary>
        /// The lookup is limited to the given PBX, and TOP 1 keeps the scalar to a single ID if
        /// several rows share the DN.
        /// </summary>
        private const string GET_ID_BY_DN = "SELECT TOP 1 ID FROM DNs WHERE DN = @dn AND PBXID = @pbxid";

        public int Loaded { get; set; }
        public string DateFormat { get; set; }

        public modImportHelpers.ImportFileType FileType { get; private set; }
        public string FilePath { get; private set; }
        public string Table { get; private set; }
        public List<string> Columns { get; private set; }
        public List<FieldMatch> FieldMatchList { get; private set; }

        /// <summary>
        /// These are the display names of the four target fields. BuildMatchList uses them as
        /// DestinationDescription, and InsertBrokenDNs compares the resolved descriptions against
        /// the same literal texts, so changing a name here means changing the matching case label
        /// too.
        /// </summary>
        public string[] ColumnHeaders = new[] { "Broken DN", "From date", "To date", "Description" };
        
        /// <summary>
        /// Determine file type from extension
        /// </summary>
        /// <param name="type"></param>
        public void SetFileType(string type)
        {
            // Matching is case-sensitive and expects the extension without a dot, so "XLS" or
            // ".xls" falls through to None.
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
                    FileType = modImportHelpers.ImportFileType.CSVText;
                    break;
                case "txt":
                    FileType = modImportHelpers.ImportFileType.TabText;
                    break;
                default:
                    FileType = modImportHelpers.ImportFileType.None;
                    break;
            }
        }

        /// <summary>
        /// Returns list of tables in file selected by user
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public List<string> GetTablesName(string path)
        {
            // The path is kept because PreloadFile, TryDetectColumns, GetFirstDateFromFile and the
            // import all read the same file.
            FilePath = path;
            return modImportHelpers.GetTables(FileType, FilePath);
        }
        /// <summary>
        /// Returns strings[][] filled with rows from table in file selected by user
        /// </summary>
        /// <param name="table"></param>
        /// <returns></returns>
        public string[,] PreloadFile(string table)
        {
            Table = table;
            // The last argument to GetDataTable differs per caller: 4 here, 1 when looking for the
            // first date, and 0 when reading headers or importing.
            return modImportHelpers.GetDataTable(FileType, FilePath, Table, 4).DataTableToArray();
        }
        /// <summary>
        /// Tries to match fields in destination table with fields from sources
        /// </summary>
        /// <returns></returns>
        public int[] TryDetectColumns()
        {
            // The list is rebuilt on each call, and SetMatches later maps the user's indexes
            // through it, so the header order here defines what those indexes mean. Blank header
            // names are skipped, so an index here can differ from the column's position in the
            // source table.
            Columns = new List<string>();

            //Get all fiel names from source file
            foreach (System.Data.DataColumn c in modImportHelpers.GetDataTable(FileType, FilePath, Table, 0).Columns)
            {
                if (!string.IsNullOrWhiteSpace(c.ColumnName))
                {
                    Columns.Add(c.ColumnName);
                }
            }

            // There is one entry per target field, in FieldMatchList order, so BuildMatchList must
            // have run first.
            int[] result = new int[FieldMatchList.Count];
            int i = 0;
            // Precedence is description, then field name, then synonym. Because BuildMatchList
            // gives description and field name the same text, the synonym is the real second
            // chance. For example, the headers BrokenDN, From, Note give [0, 1, -1, -1]. When
            // nothing matches, SourceField keeps whatever it held before.
            foreach (FieldMatch item in FieldMatchList)
            {
                //If in source we have field with destination name set field found
                if (Columns.Find(x => x == item.DestinationDescription) != null)
                {
                    item.SourceField = item.DestinationDescription;
                }
                //Does not found field in source with destination name so try to find by field name
                else if (Columns.Find(x => x == item.DestinationField) != null)
                {
                    item.SourceField = item.DestinationField;
                }
                //Does not found field in source with destination field so try with synonym
                else if (Columns.Find(x => x == item.Synonym) != null)
                {
                    item.SourceField = item.Synonym;
                }

                //If nothing found set value into -1 else set index
                result[i] = string.IsNullOrWhiteSpace(item.SourceField) ? -1 : Columns.IndexOf(item.SourceField);
                i++;
            }
            return result;
        }
        /// <summary>
        /// Builds list with fields to match in destination table
        /// </summary>
        /// <returns></returns>
        public void BuildMatchList()
        {
            // New objects start with every SourceField null, so detection begins with no mapping.
            FieldMatchList = new List<FieldMatch>
            {
                new FieldMatch { DestinationField = "Broken DN", Synonym = "BrokenDN", DestinationDescription = ColumnHeaders[0] },
                new FieldMatch { DestinationField = "From date", Synonym = "From", DestinationDescription = ColumnHeaders[1] },
                new FieldMatch { DestinationField = "To date", Synonym = "To", DestinationDescription = ColumnHeaders[2] },
                new FieldMatch { DestinationField = "Description", Synonym = "Descr.", DestinationDescription = ColumnHeaders[3] }
            };
        }
        /// <summary>
        /// Set source field
        /// </summary>
        /// <param name="matches"></param>
        /// <returns></returns>
        public bool SetMatches(string matches)
        {
            // Expects one comma-separated entry per target field, each either an index into
            // Columns or the text null. For "2,null,0,x" the indexes become [2, -1, 0, -1], which
            // maps Broken DN to Columns[2] and From date to Columns[0] and clears the other two.
            try
            {
                string[] str_matches = matches.Split(',');
                int[] int_matches = new int[str_matches.Length];
                for (int i = 0; i < str_matches.Length; i++)
                {
                    if (str_matches[i] != "null")
                    {
                        // A value that does not parse leaves the field unmapped.
                        if (!Int32.TryParse(str_matches[i], out int_matches[i]))
                            int_matches[i] = -1;
                    }
                    else
                    {
                        int_matches[i] = -1;
                    }
                }

                // An index outside Columns, more entries than FieldMatchList holds, or a null
                // input throws and gives false, and any assignments made before the failure
                // remain. Fewer entries leave the remaining fields as they were.
                for (int i = 0; i < int_matches.Length; i++)
                {
                    FieldMatchList[i].SourceField = int_matches[i] != -1 ? Columns[int_matches[i]] : null;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Fetch first date from file
        /// </summary>
        /// <returns></returns>
        public string GetFirstDateFromFile()
        {
            // Scans rows in order and returns the text of the first cell whose column is mapped to
            // From date. An empty string means there is no such column or no rows.
            System.Data.DataTable dt = modImportHelpers.GetDataTable(FileType, FilePath, Table, 1);
            foreach (System.Data.DataRow dr in dt.Rows)
            {
                for (int i = 0; i < dr.ItemArray.Length; i++)
                {
                    // Each cell's kind is found by matching the source header name against
                    // SourceField, so unmapped columns get no kind.
                    string fieldKind = FieldMatchList.FirstOrDefault(x => x.SourceField == dt.Columns[i].ColumnName)?.DestinationDescription;

                    if (!string.IsNullOrWhiteSpace(fieldKind) && fieldKind == "From date")
                    {
                        return dr.ItemArray[i].ToString();
                    }
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Imports brokend DN to database
        /// </summary>
        /// <returns></returns>
        public void InsertBrokenDNs(int pbxid, string description)
        {
            // One record object is filled across the cells of a row and replaced only after that
            // row is accepted.
            Base.BrokenDNs bdn = new Base.BrokenDNs();
            List<Base.BrokenDNs> lbdn = new List<Base.BrokenDNs>();

            System.Data.DataTable dt = modImportHelpers.GetDataTable(FileType, FilePath, Table, 0);
            // Any cell that fails a check sets this flag. It stops reading the row's remaining
            // cells, drops the row, and is cleared before the next row.
            bool exception = false;
            foreach (System.Data.DataRow dr in dt.Rows)
            {
                for (int i = 0; i < dr.ItemArray.Length; i++)
                {
                    //for file Broken DNs.xls don't know how it affects other files
                    string fieldKind = FieldMatchList.FirstOrDefault(x => x.SourceField == dt.Columns[i].ColumnName)?.DestinationDescription;
                    // An unmapped fourth column is read as the description.
                    if (i == 3 && fieldKind == null)
                    {
                        fieldKind = "Description";
                    }

                    if (!string.IsNullOrWhiteSpace(fieldKind))
                    {
                        switch (fieldKind)
                        {

                            case "Broken DN":
                                {
                                    int outInt;
                                    // The DN must parse as an integer, but the lookup binds the
                                    // original text.
                                    if (int.TryParse(dr.ItemArray[i].ToString(), out outInt))
                                    {
                                        using (var conn = Settings.TariscopeSettings.Connection.GetConnection())
                                        {
                                            try
                                            {
                                                var cmd = MSSQL.NewQuery(conn, GET_ID_BY_DN);
                                                cmd.Parameters.AddWithValue("@dn", dr.ItemArray[i].ToString());
                                                cmd.Parameters.AddWithValue("@pbxid", pbxid);
                                                // ExecuteScalar gives null when the DN is absent,
                                                // and Convert.ToInt32 turns that into 0, which the
                                                // check below rejects and logs. When the query
                                                // fails, the break leaves only the switch, and the
                                                // flag check after it ends the row.
                                                bdn.DNID = Convert.ToInt32(cmd.ExecuteScalar());
                                            }
                                            catch
                                            {
                                                exception = true;
                                                break;
                                            }

                                            if (bdn.DNID == 0)
                                            {
                                                exception = true;
                                                Logger.Info(string.Format("Import of damaged DNs. The DN = {0} is absent in the database for PBX with ID = {1}", dr.ItemArray[i], pbxid));
                                            }
                                        }
                                    }
                                    else
                                        exception = true;
                                    break;
                                }
                            case "From date":
                                {
                                    DateTime outDate;
                                    // DateFormat is passed to TryParseDate for both date columns.
                                    if (modImportHelpers.TryParseDate(dr.ItemArray[i], DateFormat, out outDate))
                                        bdn.FromDate = outDate;
                                    else
                                        exception = true;
                                    break;
                                }
                            case "To date":
                                {
                                    DateTime outDate;
                                    if (modImportHelpers.TryParseDate(dr.ItemArray[i], DateFormat, out outDate))
                                    {
                                        // The end date must be strictly later than the FromDate
                                        // already on the record, so an equal date rejects the row.
                                        // That FromDate comes from this row only if its column
                                        // comes earlier in the row.
                                        if (outDate > bdn.FromDate)
                                            bdn.ToDate = outDate;
                                        else
                                            exception = true;
                                    }
                                    else
                                        exception = true;
                                    break;
                                }
                            case "Description":
                                {
                                    // A file value shorter than two characters is replaced by the
                                    // description argument when that argument is longer than two
                                    // characters. For example, "" with "Repair" stores "Repair",
                                    // while "" with "OK" keeps "".
                                    bdn.Description = dr.ItemArray[i].ToString();

                                    if (bdn.Description.Length < 2 && description.Length > 2)
                                    {
                                        bdn.Description = description;
                                    }
                                    break;
                                }
                            default:
                                break;
                        }
                    }
                    if (exception == true) break;
                }
                // Accepted rows are queued, and all of them are written together after every row
                // has been read.
                if (!exception)
                {
                    lbdn.Add(bdn);
                    bdn = new Base.BrokenDNs();
                }
                else
                    exception = false;
            }

            //insert lbdn into database.
            InsertBrokenDNvaluesIntoDatabase(lbdn);
        }

        /// <summary>
        /// Writes each record through the stored procedure on its own connection. A failure is
        /// logged with the DN ID and the loop goes on, so one failing record does not stop the
        /// rest, and no transaction covers the batch.
        /// </summary>
        private void InsertBrokenDNvaluesIntoDatabase(List<Base.BrokenDNs> lbdn)
        {
            const string INSERT_COMMAND_TEXT = "ab_mc_brokendnaddservicesrecharge";
            const string FROM_DATE = "@fromdate";
            const string TO_DATE = "@todate";
            const string DN_ID = "@dnid";
            const string DESCRIPTION_ = "@description";

            foreach (Base.BrokenDNs dn in lbdn)
            {
                try
                {

                    using (var conn = Settings.TariscopeSettings.Connection.GetConnection())
                    {
                        using (var cmd = new Microsoft.Data.SqlClient.SqlCommand(INSERT_COMMAND_TEXT, conn))
                        {
                            cmd.CommandType = System.Data.CommandType.StoredProcedure;
                            cmd.Parameters.Add(new Microsoft.Data.SqlClient.SqlParameter(DN_ID, dn.DNID));
                            cmd.Parameters.Add(new Microsoft.Data.SqlClient.SqlParameter(FROM_DATE, dn.FromDate));
                            cmd.Parameters.Add(new Microsoft.Data.SqlClient.SqlParameter(TO_DATE, dn.ToDate));
                            cmd.Parameters.Add(new Microsoft.Data.SqlClient.SqlParameter(DESCRIPTION_, dn.Description));
                            cmd.ExecuteNonQuery();
                        }
                    }
                    Logger.Info(string.Format("Information about the damaged DN with ID = {0} was imported", dn.DNID));
                }
                catch (Exception ex)
                {
                    Logger.Info(string.Format("An error occured when the damaged DN with ID = {0} was added. Error: {1}", dn.DNID, ex));
                }
            }
        }
    }
}
