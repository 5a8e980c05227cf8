/*
 * Drives a telephone-code import for the admin UI. It maps a file extension to an import type,
 * lists the file's tables, previews a few rows and matches file columns to the twelve destination
 * fields. It also supplies currency, plan and provider lists. Start copies the settings into a new
 * TelephoneCodesImportEngine and runs it on a worker thread, whose events write progress and
 * results into static properties shared by all instances. The calls depend on each other in this
 * order: SetFileType, GetTablesName, PreloadFile, BuildMatchList, TryDetectColumns, optionally
 * SetMatches, then Start.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Extensions;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Strings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    public class TelephoneCodesImportManager
    {

        public modImportHelpers.ImportFileType FileType { get; private set; }
        public string FilePath { get; private set; }
        public string Table { get; private set; }
        public List<string> Columns { get; private set; }
        public List<FieldMatch> FieldMatchList { get; private set; }
        public bool ImportOnlyCodes { get; set; }
        public int DefaultProvider { get; set; }
        public int DefaultPlan { get; set; }
        public int Currency { get; set; }
        public bool Rounding { get; set; }
        public string Description { get; set; }
        public bool UpdateCodes { get; set; }
        /// <summary>
        /// Static, so every instance sees the last import's results, and the engine thread writes
        /// them while callers read them.
        /// </summary>
        public static int NewCodes { get; private set; }
        public static int NewRates { get; private set; }
        public static int NewCategories { get; private set; }
        public static bool IsCompleted { get; private set; }
        public static bool IsSuccess { get; private set; }
        public static string Message { get; private set; }
        /// <summary>
        /// Start doesn't reset this value, so it keeps the previous run's number until the first
        /// Processing event.
        /// </summary>
        public static int Percent { get; private set; }
        /// <summary>
        /// Display names checked against file headers first. BuildMatchList pairs them by position
        /// with the destination fields.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Code", "Name", "Rate name", "Rate per minute", "Plan", "Provider", "Call type", "Category", "From date", "To date", "Rate direction", "Rate from date" };

        /// <summary>
        /// The extension must be given without a dot and is matched by case, so "xlsx" works but
        /// "XLSX" or ".xlsx" gives None.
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
                    break;
            }
        }

        public List<string> GetTablesName(string path)
        {
            // This path is used by every later read.
            FilePath = path;
            return modImportHelpers.GetTables(FileType, FilePath);
        }

        public string[,] PreloadFile(string table)
        {
            Table = table;
            // Asks for at most five rows; the array adds the header row on top.
            return modImportHelpers.GetDataTable(FileType, FilePath, Table, MaxRecords: 5).DataTableToArray();
        }

        /// <summary>
        /// Needs BuildMatchList plus a set path and table. Blank column names are removed first, so
        /// the returned indexes refer to the cleaned list.
        /// </summary>
        public int[] TryDetectColumns()
        {
            Columns = modImportHelpers.GetColumns(FileType, FilePath, Table);
            Columns.RemoveAll(x => string.IsNullOrWhiteSpace(x));

            int[] IndexColumns = new int[FieldMatchList.Count];
            int i = 0;
            foreach (var item in FieldMatchList)
            {
                // For each field this tries the display name, then the field name, then the
                // synonym, and the first exact, case-sensitive hit wins. A field with no hit keeps
                // any SourceField it already had.
                if (Columns.Find(x => x == item.DestinationDescription) != null)
                    item.SourceField = item.DestinationDescription;
                else if (Columns.Find(x => x == item.DestinationField) != null)
                    item.SourceField = item.DestinationField;
                else if (Columns.Find(x => x == item.Synonym) != null)
                    item.SourceField = item.Synonym;
                // An unmatched field gets -1; for example, headers "Code","Name" give 0 and 1 for
                // the first two fields and -1 for the rest.
                IndexColumns[i] = string.IsNullOrWhiteSpace(item.SourceField) ? -1 : Columns.IndexOf(item.SourceField);
                i++;
            }

            return IndexColumns;
        }

        /// <summary>
        /// Rebuilding replaces any earlier matches. The list order is the index order that
        /// TryDetectColumns returns and SetMatches expects.
        /// </summary>
        public void BuildMatchList()
        {
            FieldMatchList = new List<FieldMatch>()
                {
                    new FieldMatch() { DestinationField = "Code", Synonym = "Code", DestinationDescription = ColumnHeaders[0] },
                    new FieldMatch() { DestinationField = "Name", Synonym = "Name", DestinationDescription = ColumnHeaders[1] },
                    new FieldMatch() { DestinationField = "RateName", Synonym = "Tarif name", DestinationDescription = ColumnHeaders[2] },
                    new FieldMatch() { DestinationField = "RatePerMin", Synonym = "Tarif per minute", DestinationDescription = ColumnHeaders[3] },
                    new FieldMatch() { DestinationField = "Plan", Synonym = "Plane", DestinationDescription = ColumnHeaders[4] },
                    new FieldMatch() { DestinationField = "Provider", Synonym = "Operator", DestinationDescription = ColumnHeaders[5] },
                    new FieldMatch() { DestinationField = "CallType", Synonym = "Call type", DestinationDescription = ColumnHeaders[6] },
                    new FieldMatch() { DestinationField = "Category", Synonym = "Category", DestinationDescription = ColumnHeaders[7] },
                    new FieldMatch() { DestinationField = "FromDate", Synonym = "Start date", DestinationDescription = ColumnHeaders[8] },
                    new FieldMatch() { DestinationField = "ToDate", Synonym = "End date", DestinationDescription = ColumnHeaders[9] },
                    new FieldMatch() { DestinationField = "RateDir", Synonym = "Tarif direction", DestinationDescription = ColumnHeaders[10] },
                    new FieldMatch() { DestinationField = "RateDT", Synonym = "Tarif from date", DestinationDescription = ColumnHeaders[11] },
                };
        }

        /// <summary>
        /// Takes column indexes in field order: "0,2,-1" maps Code to column 0, Name to column 2
        /// and leaves the third field as it was. Non-numbers count as -1. An index out of range, or
        /// more entries than fields, makes it return false, but matches set before that entry stay.
        /// </summary>
        public bool SetMatches(string matches)
        {
            try
            {
                var matcches = matches.Split(',');
                var indexes = new int[matcches.Length];
                for (int i = 0; i < matcches.Length; i++)
                    if (!int.TryParse(matcches[i], out indexes[i]))
                        indexes[i] = -1;

                for (int i = 0; i < indexes.Length; i++)
                    if (indexes[i] != -1)
                        FieldMatchList[i].SourceField = Columns[indexes[i]];
                return true;
            }
            catch
            {
                return false;
            }
        }

        public Dictionary<int, string> GetCurrencies()
        {
            Dictionary<int, string> currencies;

            using (var connection = TariscopeSettings.Connection.GetConnection())
                currencies = DAL.CurrencyNames.Instance(connection).Load().ToDictionary(x => x.ID, y => y.Name);

            return currencies;
        }

        public Dictionary<int, string> GetRatePlans()
        {
            Dictionary<int, string> plans;

            using (var connection = TariscopeSettings.Connection.GetConnection())
                plans = Planes.Instance(connection).LoadDetails().ToDictionary(x => x.ID, y => y.Name);

            // Remove on a missing key does nothing.
            plans.Remove(1); //Remove default plan
            return plans;
        }

        public Dictionary<int, string> GetProviders()
        {
            Dictionary<int, string> providers = new Dictionary<int, string>();

            using (var connection = TariscopeSettings.Connection.GetConnection())
                foreach (var provider in CallProviders.Instance(connection).Load())
                    providers.Add(provider.ID, provider.Name);

            providers.Remove(1); //Remove default provider
            return providers;
        }

        /// <summary>
        /// The table is read here on the calling thread, so a read error throws to the caller and
        /// IsCompleted stays false.
        /// </summary>
        public void Start()
        {
            IsCompleted = false;
            var engine = new TelephoneCodesImportEngine()
            {
                DefaultPlan = DefaultPlan,
                Currency = Currency,
                Rounding = Rounding,
                Description = Description,
                DefaultProvider = DefaultProvider,
            };
            // ToDictionary throws on a repeated DestinationField; the engine looks fields up by
            // these names.
            engine.FieldMatchList = FieldMatchList.ToDictionary(x => x.DestinationField, y => y);
            engine.FilePath = FilePath;
            engine.ImportOnlyCodes = ImportOnlyCodes;
            engine.UpdateCodes = UpdateCodes;
            engine.ImportTable = modImportHelpers.GetDataTable(FileType, FilePath, Table, 0);
            // Both handlers run on the engine thread.
            engine.Processing += Engine_Processing;
            engine.Completed += Engine_Completed;
            engine.Start();
        }

        /// <summary>
        /// Copies the outcome into the static results. On failure the counts are zero and Message
        /// holds the exception text.
        /// </summary>
        private void Engine_Completed(TelephoneCodesImportCompleteEventArgs args)
        {
            IsCompleted = true;
            IsSuccess = args.IsSuccess;
            Message = args.Message;
            NewCodes = args.NewCodes;
            NewRates = args.NewRates;
            NewCategories = args.NewCategories;
        }

        private void Engine_Processing(TelephoneCodesImportProcessingEventArgs args)
        {
            Percent = args.Percent;
        }

    }

    /// <summary>
    /// Carries the integer percent computed by the engine.
    /// </summary>
    public class TelephoneCodesImportProcessingEventArgs : EventArgs
    {

        public TelephoneCodesImportProcessingEventArgs(int Percent)
        {
            this.Percent = Percent;
        }
        public int Percent { get; private set; }
    }
}
