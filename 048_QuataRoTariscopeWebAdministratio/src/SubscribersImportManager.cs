/*
 * Runs a step-by-step import of subscriber records from an uploaded file and records its progress
 * for a caller to read. The caller sets the file type, opens the file to list its tables, previews
 * a table, builds the field list, and matches file columns to fields either automatically or from
 * a list of indexes. Start then runs SubscribersImportEngine on a separate thread. Engine events
 * write the status properties that the caller reads, and the file at FilePath is deleted once the
 * import ends or fails. Each step reads state stored by the earlier ones, so the calls must be
 * made in that order.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    /// <summary>
    /// One instance carries the chosen file, table, column matches and target IDs from one request
    /// to the next, so each import needs its own instance.
    /// </summary>
    public class SubscribersImportManager
    {
        /// <summary>
        /// Set by SaveKey and handed to the engine as ProcessingPKField.
        /// </summary>
        public AbonentsPrimaryKey Key { get; private set; }
        /// <summary>
        /// Set by SetFileType and used by every later file read; it stays None when the extension
        /// is not recognised.
        /// </summary>
        public modImportHelpers.ImportFileType FileType { get; private set; }
        /// <summary>
        /// Set by GetTablesName. The file at this path is deleted when the import completes or
        /// reports an error.
        /// </summary>
        public string FilePath { get; private set; }
        /// <summary>
        /// Set by PreloadFile; TryDetectColumns and StartThread read columns and rows from this
        /// table.
        /// </summary>
        public string Table { get; private set; }

        /// <summary>
        /// Copied into the engine as RootDepartment.
        /// </summary>
        public int DepartmentID { get; set; }
        /// <summary>
        /// Copied into the engine as PbxId.
        /// </summary>
        public int DeviceID { get; set; }
        /// <summary>
        /// Copied into the engine as NodeID. GetNodeID does not set it, so the caller must assign
        /// it.
        /// </summary>
        public int NodeID { get; set; }

        /// <summary>
        /// File column names with blank names removed. The indexes that TryDetectColumns returns
        /// and SetMatches accepts are positions in this filtered list.
        /// </summary>
        public List<string> Columns { get; private set; }

        /// <summary>
        /// BuildMatchList reads these 38 labels by position 0 to 37. Inserting or reordering a
        /// label changes the description and synonym of every entry after it.
        /// </summary>
        public string[] ColumnHeaders = {
            "Extension number (IP)",
            "Extension (IP) description",
            "Last name",
            "First name",
            "Second name",
            "Full name",
            "Department (Subscriber group)",
            "Legal entity",
            "Auxiliary ID (TN)",
            "Telephone type",
            "Equipment name",
            "Description",
            "Information",
            "Firm name",
            "Code",
            "Personal code",
            "Tax code",
            "Bank name",
            "Bank account",
            "Bank code",
            "Contract ID",
            "Contract date",
            "Privileges info",
            "Connect date",
            "Disconnect date",
            "City",
            "Area",
            "Street",
            "House",
            "Flat",
            "ZipCode",
            "E-mail",
            "Authorization code",
            "Initial balance",
            "Rate plane",
            "Password",
            "Credit",
            "Account ID"
        };

        /// <summary>
        /// Entry order is the contract for column indexes: position i in TryDetectColumns' result
        /// and item i of the SetMatches string both refer to entry i.
        /// </summary>
        public List<FieldMatch> FieldMatchList { get; private set; }

        /// <summary>
        /// These status properties are written on the import thread by the engine's event handlers,
        /// and the caller reads them to follow the import.
        /// </summary>
        public bool ImportComplete { get; private set; } = false;
        /// <summary>
        /// Set by EngineError or by an exception caught in StartThread.
        /// </summary>
        public bool ImportError { get; private set; } = false;
        public string ImportErrorMessage { get; private set; }
        /// <summary>
        /// Updated from every Progress event with the engine's processed count and total count.
        /// </summary>
        public int ImportProcessedCount { get; private set; }
        public int ImportTotalCount { get; private set; }
        /// <summary>
        /// The three added-counts are filled only when the engine reports success.
        /// </summary>
        public int ImportAbonentsAdd { get; private set; }
        public int ImportAuxAdd { get; private set; }
        public int ImportExtensionsAdd { get; private set; }


        /// <summary>
        /// <para>Set the FileType attribute to the appropriate type of the file.</para>
        /// Currently supported types are: xls, xlsx, mdb, accdb, csv, txt, dbf
        /// </summary>
        /// <param name="type">Extension of the file to be imported.</param>
        public void SetFileType(string type)
        {
            // Matching is exact and case-sensitive, so "XLS" or ".xls" both fall through to None.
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
                case "dbf":
                    FileType = modImportHelpers.ImportFileType.DBF;
                    break;
                default:
                    FileType = modImportHelpers.ImportFileType.None;
                    return;
            }
        }

        /// <summary>
        /// Get the list of tables (or sheets) from the file provided by the path
        /// </summary>
        /// <param name="path"></param>
        /// <returns>List of tables (or sheets) from the provided file.</returns>
        public List<string> GetTablesName(string path)
        {
            // The path is stored here, and later steps read the file through it. FileType must
            // already be set, because it selects how the file is opened.
            FilePath = path;
            return modImportHelpers.GetTables(FileType, FilePath);
        }

        /// <summary>
        /// Preloads the first 5 lines from the provided file.
        /// </summary>
        /// <param name="table">Name of the table or sheet</param>
        /// <returns>Two-dimensional array containing the first 5 lines from the provided file.</returns>
        public string[,] PreloadFile(string table)
        {
            Table = table;
            // Requests at most 5 rows for the preview. StartThread reads the same table with a row
            // argument of 0.
            return modImportHelpers.GetDataTable(FileType, FilePath, Table, 5).DataTableToArray();
        }

        /// <summary>
        /// Tries to match the columns from the file with the ColumnHeaders. 
        /// <br/>
        /// Depending on the result this method sets the index of the selected column. 
        /// If no match is found the index will be set to -1
        /// </summary>
        /// <returns>Integer Array containing the matched columns index. Default index is -1</returns>
        public int[] TryDetectColumns()
        {
            // Column names are read again from the file on every call, which replaces any list
            // loaded earlier.
            Columns = modImportHelpers.GetColumns(FileType, FilePath, Table);
            // Removing blank names shifts the positions that follow. For example, columns A, "", C
            // become A, C, so C is reported as index 1.
            Columns.RemoveAll(x => string.IsNullOrWhiteSpace(x));

            // BuildMatchList must have run first, or FieldMatchList is null.
            int[] result = new int[FieldMatchList.Count];
            int i = 0;

            // Names are tried in this order: description, then field name, then synonym, and the
            // first exact match wins. For the LastName entry, a column "Surname" is chosen before
            // "LastName" or "Last name".
            foreach (var matchEntry in FieldMatchList)
            {
                // When none of the three names matches, SourceField keeps whatever value it held
                // before, for example one set by SetMatches.
                if (Columns.Find(x => x == matchEntry.DestinationDescription) != null)
                    matchEntry.SourceField = matchEntry.DestinationDescription;
                else if (Columns.Find(x => x == matchEntry.DestinationField) != null)
                    matchEntry.SourceField = matchEntry.DestinationField;
                else if (Columns.Find(x => x == matchEntry.Synonym) != null)
                    matchEntry.SourceField = matchEntry.Synonym;

                // Example: with Columns = [Number, Surname] and the LastName entry matched on
                // "Surname", this slot gets 1. A SourceField that is not in Columns makes IndexOf
                // return -1.
                result[i] = string.IsNullOrWhiteSpace(matchEntry.SourceField) ? -1 : Columns.IndexOf(matchEntry.SourceField);

                i++;
            }

            return result;
        }

        /// <summary>
        /// Build a new FieldMatch list ready to be match against the file columns
        /// </summary>
        public void BuildMatchList()
        {
            // Each call replaces the whole list, which discards every SourceField set earlier. The
            // trailing numbers give each entry's position, which also equals the ColumnHeaders
            // index it uses. Entry 2 is the exception: its description is "Surname" rather than a
            // header label.
            FieldMatchList = new List<FieldMatch>
            {
                new FieldMatch { DestinationField = "Number" , DestinationDescription = ColumnHeaders[0], Synonym = ColumnHeaders[0], DestinationTable = FieldMatch.enumDestinationTable.DNs}, //0
                new FieldMatch { DestinationField = "DNDescription", DestinationDescription = ColumnHeaders[1], Synonym = ColumnHeaders[1], DestinationTable = FieldMatch.enumDestinationTable.DNs}, //1
                new FieldMatch { DestinationField = "LastName", DestinationDescription = "Surname", Synonym = ColumnHeaders[2] }, //2
                new FieldMatch { DestinationField = "FirstName", Synonym = ColumnHeaders[3], DestinationDescription = ColumnHeaders[3] }, //3
                new FieldMatch { DestinationField = "SecondName", Synonym = ColumnHeaders[4], DestinationDescription = ColumnHeaders[4] }, //4
                new FieldMatch { DestinationField = "Fullname", Synonym = ColumnHeaders[5], DestinationDescription = ColumnHeaders[5] }, //5
                new FieldMatch { DestinationField = "Department", DestinationDescription = ColumnHeaders[6], Synonym = ColumnHeaders[6], DestinationTable = FieldMatch.enumDestinationTable.Abonents}, //6
                new FieldMatch { DestinationField = "IsFirm", DestinationDescription = ColumnHeaders[7], Synonym = ColumnHeaders[7], DestinationTable = FieldMatch.enumDestinationTable.Abonents}, //7
                new FieldMatch { DestinationField = "AuxID", Synonym = ColumnHeaders[8], DestinationDescription = ColumnHeaders[8], DestinationTable = FieldMatch.enumDestinationTable.TNs}, //8
                new FieldMatch { DestinationField = "TelephoneType", DestinationDescription = ColumnHeaders[9], Synonym = ColumnHeaders[9], DestinationTable = FieldMatch.enumDestinationTable.TNs}, //9
                new FieldMatch { DestinationField = "EquipmentName", DestinationDescription = ColumnHeaders[10], Synonym = ColumnHeaders[10], DestinationTable = FieldMatch.enumDestinationTable.Abonents}, //10
                new FieldMatch { DestinationField = "Description", Synonym = ColumnHeaders[11], DestinationDescription = ColumnHeaders[11]}, //11
                new FieldMatch { DestinationField = "Information", Synonym = ColumnHeaders[12], DestinationDescription = ColumnHeaders[12]}, //12
                new FieldMatch { DestinationField = "FirmName", Synonym = ColumnHeaders[13], DestinationDescription = ColumnHeaders[13]}, //13
                new FieldMatch { DestinationField = "Code", Synonym = ColumnHeaders[14], DestinationDescription = ColumnHeaders[14]}, //14
                new FieldMatch { DestinationField = "PersonalCode", Synonym = ColumnHeaders[15], DestinationDescription = ColumnHeaders[15]}, //15
                new FieldMatch { DestinationField = "TaxCode", Synonym = ColumnHeaders[16], DestinationDescription = ColumnHeaders[16]}, //16
                new FieldMatch { DestinationField = "BankName", Synonym = ColumnHeaders[17], DestinationDescription = ColumnHeaders[17]}, //17
                new FieldMatch { DestinationField = "BankAccount", Synonym = ColumnHeaders[18], DestinationDescription = ColumnHeaders[18]}, //18
                new FieldMatch { DestinationField = "BankMFO", Synonym = ColumnHeaders[19], DestinationDescription = ColumnHeaders[19]}, //19
                new FieldMatch { DestinationField = "ContractID", Synonym = ColumnHeaders[20], DestinationDescription = ColumnHeaders[20]}, //20
                new FieldMatch { DestinationField = "ContractDate", Synonym = ColumnHeaders[21], DestinationDescription = ColumnHeaders[21]}, //21
                new FieldMatch { DestinationField = "PrivilegesInfo", Synonym = ColumnHeaders[22], DestinationDescription = ColumnHeaders[22]}, //22
                new FieldMatch { DestinationField = "ConnectDate", Synonym = ColumnHeaders[23], DestinationDescription = ColumnHeaders[23]}, //23
                new FieldMatch { DestinationField = "DisconnectDate", Synonym = ColumnHeaders[24], DestinationDescription = ColumnHeaders[24]}, //24
                new FieldMatch { DestinationField = "City", Synonym = ColumnHeaders[25], DestinationDescription = ColumnHeaders[25]}, //25
                new FieldMatch { DestinationField = "Area", Synonym = ColumnHeaders[26], DestinationDescription = ColumnHeaders[26]}, //26
                new FieldMatch { DestinationField = "Street", Synonym = ColumnHeaders[27], DestinationDescription = ColumnHeaders[27]}, //27
                new FieldMatch { DestinationField = "House", Synonym = ColumnHeaders[28], DestinationDescription = ColumnHeaders[28]}, //28
                new FieldMatch { DestinationField = "Flat", Synonym = ColumnHeaders[29], DestinationDescription = ColumnHeaders[29]}, //29
                new FieldMatch { DestinationField = "ZipCode", Synonym = ColumnHeaders[30], DestinationDescription = ColumnHeaders[30]}, //30
                new FieldMatch { DestinationField = "Email", Synonym = ColumnHeaders[31], DestinationDescription = ColumnHeaders[31]}, //31
                new FieldMatch { DestinationField = "AuthCode", Synonym = ColumnHeaders[32], DestinationDescription = ColumnHeaders[32]}, //32
                new FieldMatch { DestinationField = "InitialBalance", Synonym = ColumnHeaders[33], DestinationDescription = ColumnHeaders[33]}, //33
                new FieldMatch { DestinationField = "PlaneID", Synonym = ColumnHeaders[34], DestinationDescription = ColumnHeaders[34]}, //34
                new FieldMatch { DestinationField = "Password", Synonym = ColumnHeaders[35], DestinationDescription = ColumnHeaders[35]}, //35
                new FieldMatch { DestinationField = "Credit", Synonym = ColumnHeaders[36], DestinationDescription = ColumnHeaders[36]}, //36
                new FieldMatch { DestinationField = "AccountId", Synonym = ColumnHeaders[37], DestinationDescription = ColumnHeaders[37]}, //37
            };
        }

        /// <summary>
        /// Expects comma-separated positions in Columns, one for each FieldMatchList entry in
        /// order. For example, "0,-1,2" sets entry 0 to Columns[0], keeps entry 1 unchanged and
        /// sets entry 2 to Columns[2]. Returns false on any exception, such as a null string, a
        /// position outside Columns or more items than entries. Entries assigned before the failure
        /// keep their new values.
        /// </summary>
        public bool SetMatches(string matches)
        {
            try
            {
                // Split does not trim, so an item like " 3" is parsed by int.TryParse, which
                // allows surrounding white space.
                var matchesArr = matches.Split(',');
                var indexArr = new int[matchesArr.Length];

                for (int i = 0; i < matchesArr.Length; i++)
                {
                    // An unparsable item leaves its entry alone, as -1 does.
                    if (!int.TryParse(matchesArr[i], out indexArr[i]))
                        indexArr[i] = -1;
                }

                // -1 never clears a match, so a column found by TryDetectColumns survives an
                // explicit -1.
                for (int i = 0; i < indexArr.Length; i++)
                {
                    // Any value other than -1, including other negative numbers, is used as an
                    // index; an out-of-range value throws and the method returns false.
                    if (indexArr[i] != -1)
                        FieldMatchList[i].SourceField = Columns[indexArr[i]];
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Stores the number as the primary-key choice through a cast and returns false only if
        /// that conversion throws.
        /// </summary>
        public bool SaveKey(int id)
        {
            try
            {
                Key = (AbonentsPrimaryKey)id;
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Reads the department's node from the database. The parameter hides the DepartmentID
        /// property, and the result is only returned, never stored.
        /// </summary>
        public int GetNodeID(int DepartmentID)
        {
            // A new connection is opened for each call and disposed when the block ends.
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                return Departments.Instance(connection).Details(DepartmentID).NodeID;
            }
        }

        /// <summary>
        /// Maps the ID of each device loaded for the node to its name. ToDictionary throws if two
        /// devices share an ID.
        /// </summary>
        public Dictionary<int, string> GetDevices(int NodeID)
        {
            var result = new Dictionary<int, string>();
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                result = PBXs.Instance(connection).Load(NodeID).ToDictionary(x => x.ID, y => y.Name);
            }
            return result;
        }

        public void Start()
        {
            // The worker copies the caller's UI culture, so culture-dependent text produced on it
            // follows the request's culture rather than the thread default.
            var th = new Thread(StartThread)
            {
                CurrentUICulture = Thread.CurrentThread.CurrentUICulture
            };
            // Returns at once. Results arrive only through the status properties.
            th.Start();
        }

        private void StartThread()
        {
            // MatchFields is built when the thread starts, so column matches changed after Start
            // are not seen by the engine.
            var engine = new SubscribersImportEngine(TariscopeSettings.Connection.ConnectionString)
            {
                NodeID = NodeID,
                PbxId = DeviceID,
                RootDepartment = DepartmentID,
                ConnectionString = TariscopeSettings.Connection.ConnectionString,
                MatchFields = FieldMatchToDictionary(),
                ProcessingPKField = Key
            };
            
            // Handlers are attached before Start so that no event raised during the run is missed.
            engine.Error += EngineError;
            engine.Progress += EngineProgress;
            engine.Complete += EngineComplete;
            try
            {
                // The full table is read on the worker thread. Any exception from the read or from
                // engine.Start is turned into an error state below.
                engine.Start(FilePath, modImportHelpers.GetDataTable(FileType, FilePath, Table, 0));
            }
            catch (Exception ex)
            {
                // The file is also deleted on this path, so a failed run cannot be retried without
                // uploading the file again.
                ImportError = true;
                ImportErrorMessage = ex.Message;
                DeleteTempFile();
            }
        }

        private void EngineProgress(object sender, SyncronizationProgressEventArgs e)
        {
            ImportProcessedCount = e.ProgressValue;
            ImportTotalCount = e.TotalItems;
        }

        private void EngineError(object sender, ErrorEventArgs e)
        {
            ImportError = true;
            // Only the exception's message is kept, and the stack trace and inner exceptions are
            // dropped.
            ImportErrorMessage = e.GetException().Message;
            DeleteTempFile();
        }

        /// <summary>
        /// Keys entries by DestinationField. Add throws on a duplicate key, so every entry in
        /// BuildMatchList must keep a distinct field name.
        /// </summary>
        private Dictionary<string, FieldMatch> FieldMatchToDictionary()
        {
            var result = new Dictionary<string, FieldMatch>();
            foreach (var entry in FieldMatchList)
            {
                result.Add(entry.DestinationField, entry);
            }

            return result;
        }

        private void DeleteTempFile()
        {
            // Can be reached from the caught exception, from EngineError and from EngineComplete.
            // The check skips deletion when the file is already gone.
            if (File.Exists(FilePath))
            {
                File.Delete(FilePath);
            }
        }

        private void EngineComplete(object sender, ImportCompleteEventArgs e)
        {
            // A failed run leaves ImportComplete false. The caller must read ImportError to tell a
            // failure from a run that is still going.
            ImportComplete = e.IsSuccess;
            if (ImportComplete)
            {
                // Each statistic is turned into text and parsed, so a missing key or a non-integer
                // value throws inside this handler.
                ImportAbonentsAdd = int.Parse(e.StatisticInfo[ImportStatusType.ElementsAdded].ToString());
                ImportAuxAdd = int.Parse(e.StatisticInfo[ImportStatusType.AddedAuxIDs].ToString());
                ImportExtensionsAdd = int.Parse(e.StatisticInfo[ImportStatusType.AddedExtensions].ToString());
            }
            // The file is deleted whether the run succeeded or failed.
            DeleteTempFile();
        }
    }
}
