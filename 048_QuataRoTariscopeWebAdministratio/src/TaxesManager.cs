/*
 * Manages tax records. Static helpers open a new SQL connection for each call and load, add, edit
 * or delete taxes through the DAL, and Sort orders TaxModel lists by the column name and direction
 * held in the cookie-backed base. An instance loads every tax once in its constructor and serves
 * that snapshot as a five-column export table, giving cell text, types, sizes and styles by row
 * and column index. Only the constructor assigns the snapshot, so later database changes are not
 * seen by an existing instance.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Export;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{ 
    public class TaxesManager : CookieBase<TaxModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Snapshot in the order Load returned it; export row indexes point into this list.
        /// </summary>
        List<DAL.Tax> taxes;
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public TaxesManager() : base("Taxes")
        {
            taxes = GetTaxes().ToList();
        }

     

        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// An unmatched SortColumnName leaves the list as it was. IsAsc false sorts descending and
        /// true sorts ascending. For example, Percentage values 5, 20, 10 with IsAsc false come out
        /// as 20, 10, 5.
        /// </summary>
        public override List<TaxModel> Sort(List<TaxModel> list)
        {
            switch (SortColumnName)
            {
                case "ID":
                    if (IsAsc == false)
                        return list.OrderByDescending(item => item.ID).ToList();
                    else
                        return list.OrderBy(item => item.ID).ToList();
                case "FullName":
                    if (IsAsc == false)
                        return list.OrderByDescending(item => item.FullName).ToList();
                    else
                        return list.OrderBy(item => item.FullName).ToList();
                case "ShortName":
                    if (IsAsc == false)
                        return list.OrderByDescending(item => item.ShortName).ToList();
                    else
                        return list.OrderBy(item => item.ShortName).ToList();
                case "Code":
                    if (IsAsc == false)
                        return list.OrderByDescending(item => item.Code).ToList();
                    else
                        return list.OrderBy(item => item.Code).ToList();
                case "Percentage":
                    if (IsAsc == false)
                        return list.OrderByDescending(item => item.Percentage).ToList();
                    else
                        return list.OrderBy(item => item.Percentage).ToList();
            }

            return list;
        }

        /// <summary>
        /// Header order matches the column indexes used by GetCellType and GetCellText: 0 ID, 1
        /// short name, 2 full name, 3 code, 4 percentage.
        /// </summary>
        public static string[] ColumnHeaders = new string[] { "ID", "Short name", "Full name", "Code", "Percentage" };
       
        public static IEnumerable<DAL.Tax> GetTaxes()
        {
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Taxes.Instance(Connection).Load();
            }
        }

        public static DAL.Tax GetTax(int ID)
        {
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                // Loads every tax and filters it in memory, so an ID with no match returns null.
                return DAL.Taxes.Instance(Connection).Load().FirstOrDefault(x => x.ID == ID);
            }
        }

        public static int EditTax(DAL.Tax tax)
        {
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Taxes.Instance(Connection).Save(tax);
            }
        }

        /// <summary>
        /// Add creates the row from the short name alone and returns the new ID. That ID is copied
        /// into tax before Save writes the other fields, and both calls use one connection. The
        /// result is whatever Save returns.
        /// </summary>
        public static int AddTax(DAL.Tax tax)
        {
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                tax.ID = DAL.Taxes.Instance(Connection).Add(tax.ShortName);
                return DAL.Taxes.Instance(Connection).Save(tax);
            }
        }

        public static bool DeleteTax(int id)
        {
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Taxes.Instance(Connection).Delete(id);
            }
        }

        public static List<TaxModel> TaxesToList()
        {
            List<TaxModel> list = new List<TaxModel>();
            foreach (DAL.Tax tax in GetTaxes())
            {
                list.Add(new TaxModel()
                {
                    ID = tax.ID,
                    Code = tax.Code,
                    FullName = tax.FullName,
                    Percentage = tax.Percentage,
                    ShortName = tax.ShortName
                });
            }
            return list;
        }

        public static List<int> TaxesToIntList()
        {
            List<int> list = new List<int>();
            foreach (DAL.Tax tax in GetTaxes())
            {
                list.Add(tax.ID);
            }
            return list;
        }

        public ExportTo Format { get; set; }
        /// <summary>
        /// Must stay equal to the length of ColumnHeaders, because GetColumnName indexes that array
        /// directly and any column outside 0–4 throws there.
        /// </summary>
        public int ColumnsCount => 5;
        public int RowsCount => taxes.Count();

        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(int);
                case 1: return typeof(string);
                case 2: return typeof(string);               
                case 3: return typeof(string);
                // Percentage is typed as double so exports can treat it as a number, although its
                // text comes from the culture-dependent ToString.
                case 4: return typeof(double);
                default: return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Columns are 200 wide when an export format is set and 160 when Format is none.
            if (Format != ExportTo.none)
                return 200;
            return 160;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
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
            switch (column)
            {
                // A row outside the snapshot throws. A column outside 0–4 falls through to an
                // empty string.
                case 0: return taxes[row].ID.ToString() ?? "";
                case 1: return taxes[row].ShortName ?? "";
                case 2: return taxes[row].FullName ?? "";
                case 3: return taxes[row].Code ?? "";
                case 4: return taxes[row].Percentage.ToString() ?? "";
            }
            return string.Empty;
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 is the header row and gets the head style, while every other row gets the regular
        /// style. The Lazy wrapper is created on the first style request.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
                return Style.Value.GetHeadStyle();
            return Style.Value.GetRegularStyle();
        }
    }
}
