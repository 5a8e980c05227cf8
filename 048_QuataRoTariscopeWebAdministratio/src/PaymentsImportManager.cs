/*
 * Imports payments from a spreadsheet, database or text file into PaymentModel objects tied to
 * abonents found in the database. Callers go step by step, each call storing state the next one
 * reads: SetFileType sets FileType, GetTablesName stores FilePath, PreloadFile stores Table,
 * BuildMatchList creates FieldMatchList, and TryDetectColumns or SetMatches fill each
 * FieldMatch.SourceField with a file column name. GetFirstDateFromFile and GeneratePayments then
 * read the file again and route each cell by the DestinationDescription of the FieldMatch whose
 * SourceField equals the cell's column name. GeneratePayment builds one payment from values passed
 * in directly.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class PaymentsImportManager
    {
        private const string GET_ABONENT_ID_BY_ACCOUNT_NUMBER = "SELECT TOP 1 ID FROM Abonents WHERE AccountId=@value";
        /// <summary>
        /// Matches a DN to its owning abonent; the join keeps only DNs whose abonent exists in
        /// ab_mc_abonents.
        /// </summary>
        private const string GET_ABONENT_ID_BY_DN = "SELECT TOP 1 DNs.AbonentID FROM ab_mc_abonents AS A INNER JOIN DNs ON DNs.AbonentID=A.ID WHERE DNs.DN=@value";
        private const string GET_ABONENT_ID_BY_NAME = "SELECT TOP 1 ID FROM ab_mc_abonents WHERE FullName=@value";

        /// <summary>
        /// Set by GeneratePayments: TotalPayments counts every row read and Loaded only the
        /// payments kept, so their difference is the number of rows dropped for lack of an abonent.
        /// </summary>
        public int Loaded { get; set; }
        public int TotalPayments { get; set; }
        /// <summary>
        /// Exact format for Payment date cells, parsed with the invariant culture; a cell that does
        /// not fit gets the current time instead.
        /// </summary>
        public string DateFormat { get; set; }
        /// <summary>
        /// These strings are also the DestinationDescription values in BuildMatchList and the case
        /// labels in GeneratePayments, and "Payment date" is compared literally in
        /// GetFirstDateFromFile, so changing one here stops that column from being handled unless
        /// those places change too.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "ID", "Account number", "DN", "Name", "Payment date", "Amount", "Description", "Bank", "Payment type" };
		public modImportHelpers.ImportFileType FileType { get; private set; }
        public string FilePath { get; private set; }
        public string Table { get; private set; }
        public List<string> Columns { get; private set; }
        public List<FieldMatch> FieldMatchList { get; private set; }

        /// <summary>
        /// Expects a lowercase extension without the dot; any other text, such as "XLS" or ".csv",
        /// gives the enum value cast from -1.
        /// </summary>
        public void SetFileType(string type)
        {
            switch (type)
            {
                case "xls": FileType = modImportHelpers.ImportFileType.Excel; break;
                case "xlsx": FileType = modImportHelpers.ImportFileType.Excel2007; break;
                case "mdb": FileType = modImportHelpers.ImportFileType.Access; break;
                case "accdb": FileType = modImportHelpers.ImportFileType.Access2007; break;
                case "csv": FileType = modImportHelpers.ImportFileType.CSVText; break;
                case "txt": FileType = modImportHelpers.ImportFileType.TabText; break;
                case "dbf": FileType = modImportHelpers.ImportFileType.DBF; break;
                default: FileType = (modImportHelpers.ImportFileType)(-1); break;
            }
        }

        /// <summary>
        /// Stores the path for every later read of the file, so FileType must already be set when
        /// this runs.
        /// </summary>
        public List<string> GetTablesName(string path)
        {
            FilePath = path;
            return modImportHelpers.GetTables(FileType, FilePath);
        }

        /// <summary>
        /// Stores the chosen table for all later reads and returns the rows read as a
        /// two-dimensional string array.
        /// </summary>
        public string[,] PreloadFile(string table)
        {
            Table = table;
            return modImportHelpers.GetDataTable(FileType, FilePath, Table, 5).DataTableToArray();
        }

        /// <summary>
        /// Needs BuildMatchList first. Returns one entry per FieldMatchList item in list order: the
        /// index of its source column within Columns, or -1.
        /// </summary>
        public int[] TryDetectColumns()
        {
            // Blank column names are dropped, so indexes in Columns count only named columns and
            // can differ from column positions in the file.
            Columns = new List<string>();
            foreach (var column in modImportHelpers.GetDataTable(FileType, FilePath, Table, 1).Columns)
            {
                if (!string.IsNullOrWhiteSpace(((DataColumn)column).ColumnName))
                    Columns.Add(((DataColumn)column).ColumnName);
            }
            int[] columnsMatches = new int[FieldMatchList.Count];
            int i = 0;
            foreach (var item in FieldMatchList)
            {
                // Tries the description, then the field name, then the synonym, each as an exact
                // case-sensitive match. Example: with columns Date, Amount, Account, the Payment
                // date item finds neither "Payment date" string and takes Date through its
                // synonym, giving index 0, while Account number takes Account, index 2. An item
                // with no match keeps whatever SourceField it had before.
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
                // Gives -1 for an empty SourceField and, through IndexOf, for a leftover
                // SourceField that is not among Columns.
                columnsMatches[i] = string.IsNullOrWhiteSpace(item.SourceField) ? -1 : Columns.IndexOf(item.SourceField);
                i++;
            }
            return columnsMatches;
        }

        /// <summary>
        /// Must run before TryDetectColumns, SetMatches or any import, since all of them read
        /// FieldMatchList; calling it again discards earlier matches. Item order follows
        /// ColumnHeaders, and SetMatches and TryDetectColumns rely on that order.
        /// </summary>
        public void BuildMatchList()
        {
            FieldMatchList = new List<FieldMatch>()
            {
                new FieldMatch(){ DestinationField = "ID", Synonym = "id", DestinationDescription = ColumnHeaders[0] },
                new FieldMatch(){ DestinationField = "Account number", Synonym = "Account", DestinationDescription = ColumnHeaders[1] },
                new FieldMatch(){ DestinationField = "DN", Synonym = "Extension", DestinationDescription = ColumnHeaders[2] },
                new FieldMatch(){ DestinationField = "Name", Synonym = "Abonent", DestinationDescription = ColumnHeaders[3] },
                new FieldMatch(){ DestinationField = "Payment date", Synonym = "Date", DestinationDescription = ColumnHeaders[4] },
                new FieldMatch(){ DestinationField = "Amount", Synonym = "Payment", DestinationDescription = ColumnHeaders[5] },
                new FieldMatch(){ DestinationField = "Description", Synonym = "description", DestinationDescription = ColumnHeaders[6] },
                new FieldMatch(){ DestinationField = "Bank", Synonym = "Payment bank", DestinationDescription = ColumnHeaders[7] },
                new FieldMatch(){ DestinationField = "Payment type", Synonym = "Type", DestinationDescription = ColumnHeaders[8] },
            };
        }

        /// <summary>
        /// Takes a comma-separated list of Columns indexes, one per FieldMatchList item in order;
        /// an entry that is not an integer, such as an empty one, clears that item's match.
        /// Example: "2,,0" maps ID to Columns[2], clears Account number, maps DN to Columns[0] and
        /// leaves the later items unchanged.
        /// </summary>
        public bool SetMatches(string matches)
        {
            try
            {
                var s = matches.Split(',');
                var a = new int[s.Length];
                for (int i = 0; i < s.Length; i++)
                    if (!int.TryParse(s[i], out a[i]))
                        a[i] = -1;
                for (int i = 0; i < a.Length; i++)
                    FieldMatchList[i].SourceField = a[i] == -1 ? null : Columns[a[i]];
                return true;
            }
            catch
            {
                // Reached when an index is out of range, there are more entries than items, or
                // Columns or FieldMatchList is still null; items assigned before the failure keep
                // their new values.
                return false;
            }
        }

        /// <summary>
        /// Returns the text of the mapped Payment date cell in the first row, or an empty string
        /// when no column maps to Payment date or the table has no rows.
        /// </summary>
        public string GetFirstDateFromFile()
        {
            var dataTable = modImportHelpers.GetDataTable(FileType, FilePath, Table, 1);
            string Match, payment_date = string.Empty;
            foreach (DataRow row in dataTable.Rows)
                for (int i = 0; i < row.ItemArray.Length; i++)
                {
                    // When several items share this SourceField, only the first one counts.
                    Match = FieldMatchList.FirstOrDefault(x => x.SourceField == dataTable.Columns[i].ColumnName)?.DestinationDescription;
                    if (!string.IsNullOrWhiteSpace(Match) && Match == "Payment date")
                    {
                        payment_date = row.ItemArray[i].ToString();
                        return payment_date;
                    }
                }
            return string.Empty;
        }

        /// <summary>
        /// Opens one connection for the whole file and builds one payment per row; a row is kept
        /// only when an ID, Account number, DN or Name cell resolves to an existing abonent.
        /// </summary>
        public List<PaymentModel> GeneratePayments()
        {
            List<PaymentModel> result = new List<PaymentModel>();
			var datatable = modImportHelpers.GetDataTable(FileType, FilePath, Table, (0));
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var abonents = Abonents.Instance(conn);
                TotalPayments = datatable.Rows.Count;
                // These flags record which lookup has already set the abonent in the current row,
                // so later identifying cells in the same row know whether to try again.
                bool setId = false;
                bool setAccountId = false;
                bool setFullName = false;
                foreach (DataRow row in datatable.Rows)
                {
                    setId = false;
                    setAccountId = false;
                    setFullName = false;
                    PaymentModel payment = new PaymentModel();
                    // Default for rows without a usable Payment date cell.
                    payment.PaymentDate = DateTime.Now;
                    // Cells are handled in file column order, and each abonent check below only
                    // sees what earlier cells in the row set, so column order decides which lookup
                    // wins. Example: with Name before ID, the name match is replaced by the ID
                    // match; with ID before Name, the name lookup still runs because setAccountId
                    // is false, and it can replace the ID match.
                    for (int i = 0; i < row.ItemArray.Length; i++)
                    {
                        var Match = FieldMatchList.FirstOrDefault(x => x.SourceField == datatable.Columns[i].ColumnName)?.DestinationDescription;
                        if (!string.IsNullOrWhiteSpace(Match))
                        {
                            switch (Match)
                            {
                                case "ID":
                                    if (!int.TryParse(row.ItemArray[i].ToString(), out int id))
                                        break;
                                    var abonent = abonents.Details(id);
                                    if (abonent == null)
                                        break;
                                    SetPaymentAbonent(id, ref payment, abonent);
                                    setId = true;
                                    break;
                                case "Account number":
                                    // Runs unless an ID cell has already found an abonent.
                                    if (payment.AbonentId <= 0 || payment.AbonentId == null || !setId)
                                    {
                                        // If the lookup throws, the raw account text is kept in
                                        // TariscopeAbonentName, and the row has no abonent unless
                                        // another cell finds one.
                                        try
                                        {
                                            var newId = GetAbonentId(conn, GET_ABONENT_ID_BY_ACCOUNT_NUMBER, row.ItemArray[i]);
                                            var newAbonent = abonents.Details(newId);
                                            if (newAbonent != null)
                                            {
                                                SetPaymentAbonent(newId, ref payment, newAbonent);
                                                setAccountId = true;
                                            }
                                        }
                                        catch { payment.TariscopeAbonentName = row.ItemArray[i].ToString(); }
                                    }
                                    break;
                                case "DN":
                                    // Runs only when no earlier ID, account or name cell in this
                                    // row has set a positive abonent ID; a throwing lookup keeps
                                    // the raw DN text in AbonentNumber.
                                    if (payment.AbonentId <= 0 || payment.AbonentId == null || !(setId || setAccountId || setFullName))
                                    {
                                        try
                                        {
                                            int newId = GetAbonentId(conn, GET_ABONENT_ID_BY_DN, row.ItemArray[i]);
                                            var newAbonent = abonents.Details(newId);
                                            if (newAbonent != null)
                                                SetPaymentAbonent(newId, ref payment, newAbonent);
                                        }
                                        catch { payment.AbonentNumber = row.ItemArray[i].ToString(); }
                                    }
                                    break;
                                case "Name":
                                    // Runs unless an account number match came first, so it can
                                    // replace an abonent found by ID.
                                    if (payment.AbonentId <= 0 || payment.AbonentId == null || !setAccountId)
                                    {
                                        try
                                        {
                                            var newId = GetAbonentId(conn, GET_ABONENT_ID_BY_NAME, row.ItemArray[i]);
                                            var newAbonent = abonents.Details(newId);
                                            if (newAbonent != null)
                                            {
                                                SetPaymentAbonent(newId, ref payment, newAbonent);
                                                setFullName = true;
                                            }
                                        }
                                        catch { payment.AbonentFullName = row.ItemArray[i].ToString(); }
                                    }
                                    break;
                                case "Payment date":
                                    // A value that does not fit DateFormat falls back to the
                                    // current time rather than dropping the row.
                                    payment.PaymentDate = DateTime.TryParseExact(row.ItemArray[i].ToString(), DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out var result2) ? result2 : DateTime.Now;
                                    break;
                                case "Amount":
                                    // Parsed with the current culture; unparsable text leaves
                                    // amount at 0, and the payment is still kept.
                                    decimal.TryParse(row.ItemArray[i].ToString(), out decimal amount);
                                    payment.Amount = amount;
                                    break;
                                case "Description":
                                    payment.Description = row.ItemArray[i].ToString();
                                    break;
                                case "Bank":
                                    payment.BankName = row.ItemArray[i].ToString();
                                    break;
                                case "Payment type":
                                    // Unparsable text gives 0, and the number is cast to Payment
                                    // without checking that it is a defined value.
                                    int.TryParse(row.ItemArray[i].ToString(), out int pt);
                                    payment.PaymentType = (Payment)pt;
                                    break;
                            }
                        }
                    }
                    // A null AbonentId compares false, so rows with no resolved abonent are
                    // dropped here.
                    if (payment.AbonentId > 0)
                        result.Add(payment);
                }
            }
            Loaded = result.Count;
            return result;
        }

        /// <summary>
        /// If no abonent has this ID, the abonent fields keep their defaults while the remaining
        /// fields are still filled in.
        /// </summary>
        public PaymentModel GeneratePayment(int ID, decimal Cost, DateTime PaymentDate, string Bank, string Description, int PaymentType)
        {
            PaymentModel payment = new PaymentModel();
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var abonent = Abonents.Instance(conn).Details(ID);
                if (abonent != null)
                {
                    SetPaymentAbonent(ID, ref payment, abonent);
                }
            }
            payment.Amount = Cost;
            payment.PaymentDate = PaymentDate;
            payment.BankName = Bank ?? "";
            payment.Description = Description ?? "";
            payment.PaymentType = (Payment)PaymentType;
            return payment;
        }

        /// <summary>
        /// Runs the query with the value converted to text; when no row matches, ExecuteScalar
        /// returns null, Convert.ToInt32 turns that into 0, and that ID is then passed to Details.
        /// </summary>
        private static int GetAbonentId(SqlConnection conn, string query, object value)
        {
            using (SqlCommand command = MSSQL.NewQuery(conn, query))
            {
                command.Parameters.AddWithValue("@value", Convert.ToString(value));
                return Convert.ToInt32(command.ExecuteScalar());
            }
        }

        /// <summary>
        /// Overwrites any raw text that a failed lookup stored earlier in the same row.
        /// </summary>
        private void SetPaymentAbonent(int id, ref PaymentModel pm, Abonent abonent)
        {
            pm.AbonentId = id;
            pm.AbonentFullName = abonent.FullName;
            pm.AbonentNumber = abonent.FirstDN;
            pm.TariscopeAbonentName = abonent.GetAccountId;
        }
    }
}
