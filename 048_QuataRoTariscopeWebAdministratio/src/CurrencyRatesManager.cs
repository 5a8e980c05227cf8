/*
 * Loads currencies and their rates toward the main currency from the database into an in-memory
 * list, filters that list by a search string, and serves the filtered rows as a five-column export
 * table. LoadCurrencyRates must run before lookups, searching or UpdateCurrencyRate, because they
 * read CurrencyRates. SearchCurrencyRates must run before export, because row count, cell text and
 * cell styles read SearchPool. Each write opens its own connection and calls a DAL repository
 * directly without touching the cached list, so changes show only after the next load.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministrator.Exchange;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CurrencyRatesManager : CookieBase<CurrencyRateModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// How a currency rate is updated: for each day of a period, for one day, or for now.
        /// </summary>
        public enum UpdateRateType
        {
            Period,
            Day,
            Now
        }

        /// <summary>
        /// Result of SetupMainCurrency: the stored procedure's return value; 0 is a failure.
        /// </summary>
        public enum Setup
        {
            DBActionFailed = 0,
            DBActionOK = 1
        }

        /// <summary>
        /// Set only by LoadCurrencyRates; SetupMainCurrency does not change it, so it keeps the old
        /// id until the next load.
        /// </summary>
        public int MainCurrencyID { get; private set; }
        public string Search { get; set; }

        /// <summary>
        /// Holds the same model objects as CurrencyRates, not copies. It is null until the first
        /// SearchCurrencyRates call, and RowsCount and the cell methods index into it.
        /// </summary>
        public List<CurrencyRateModel> SearchPool { get; private set; }

        public List<CurrencyRateModel> CurrencyRates { get; private set; }

        /// <summary>
        /// The order must match the column indexes used by GetCellType and GetCellText, since
        /// GetColumnName indexes this array directly.
        /// </summary>
        public string[] ColumnHeaders = { "ID", "Name", "Description", "Code", "Rate" };

        /// <summary>
        /// The style wrapper is created on the first read of Style.Value, so its first use happens
        /// during export.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public CurrencyRatesManager() : base("CurrencyRates") { }

        public override void InitColumns()
        {
            // Starts with an empty dictionary, so this table has no entries in Columns.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// Uses SortColumnName and IsAsc from the base class. An unknown column name returns the
        /// same list instance unsorted. The Rate column orders by whatever GetCurrentRate returns.
        /// </summary>
        public override List<CurrencyRateModel> Sort(List<CurrencyRateModel> list)
        {
            switch (SortColumnName)
            {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
                case "Name":
                    return IsAsc ? list.OrderBy(item => item.Name).ToList() : list.OrderByDescending(item => item.Name).ToList();
                case "Description":
                    return IsAsc ? list.OrderBy(item => item.Description).ToList() : list.OrderByDescending(item => item.Description).ToList();
                case "Code":
                    return IsAsc ? list.OrderBy(item => item.Code).ToList() : list.OrderByDescending(item => item.Code).ToList();
                case "Rate":
                    return IsAsc ? list.OrderBy(item => item.GetCurrentRate()).ToList() : list.OrderByDescending(item => item.GetCurrentRate()).ToList();
            }
            return list;
        }

        public void SearchCurrencyRates()
        {
            // Reuses the list and clears it, so results from an earlier search do not carry over.
            if (SearchPool == null)
            {
                SearchPool = new List<CurrencyRateModel>();
            }
            else
            {
                SearchPool.Clear();
            }
            foreach (var item in CurrencyRates)
            {
                var inName = false;
                var inDescription = false;
                var inCode = false;

                // A blank or whitespace search marks every currency as a match, so the pool equals
                // the full list.
                if (string.IsNullOrWhiteSpace(Search))
                {
                    inName = true;
                }
                else
                {
                    // The match is a case-insensitive substring test on name, description or code.
                    // For example, Search "EUR" lowercases to "eur" and matches Name "Euro".
                    inName = item.Name.ToLower().Contains(Search.ToLower());
                    inDescription = item.Description.ToLower().Contains(Search.ToLower());
                    inCode = item.Code.ToLower().Contains(Search.ToLower());
                }

                if (inName || inDescription || inCode)
                {
                    SearchPool.Add(item);
                }
            }
        }

        public CurrencyRateModel GetCurrencyRate(int id)
        {
            // Returns null when the id is not in the last loaded list.
            return CurrencyRates.FirstOrDefault(x => x.ID == id);
        }

        public bool DeleteCurrencyRate(int id)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Removes the currency record from the database. The cached CurrencyRates still
                // holds it until reloaded.
                return CurrencyNames.Instance(conn).Delete(id);
            }
        }

        public bool DeleteRate(int id)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Deletes one rate record by its own id, not by currency id.
                return QuataRo.Tariscope.DAL.CurrencyRates.Instance(conn).Delete(id);
            }
        }

        public string GetCurrencyRateName(int id)
        {
            // Unlike GetCurrencyRate, this dereferences the result, so an id not in the list
            // raises NullReferenceException.
            return CurrencyRates.FirstOrDefault(x => x.ID == id).Name;
        }

        public int AddCurrencyRate(string name)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Stores the name with empty description and code, and returns whatever int the
                // repository's Add returns.
                return CurrencyNames.Instance(conn).Add(name, "", "");
            }
        }

        public int SaveCurrencyRate(CurrencyRateModel crm)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Only the name fields are written. Rates and IsMain on the model are not passed
                // to the repository.
                return CurrencyNames.Instance(conn).Save(new CurrencyName { ID = crm.ID, Name = crm.Name, Code = crm.Code, Description = crm.Description });
            }
        }

        public bool IsUniqueCurrencyRateName(string name)
        {
            // The check is case-insensitive and only covers the cached list, not the database.
            return CurrencyRates.FirstOrDefault(x => x.Name.ToLower() == name.ToLower()) == null;
        }

        public string GetMainCurrencyRateName()
        {
            // Depends on MainCurrencyID from the last LoadCurrencyRates call.
            return GetCurrencyRateName(MainCurrencyID);
        }

        public void LoadCurrencyRates()
        {
            if (CurrencyRates == null)
            {
                CurrencyRates = new List<CurrencyRateModel>();
            }
            else
            {
                CurrencyRates.Clear();
            }
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var from_cRepo = CurrencyNames.Instance(conn);
                // The main id is read before the loop because the rate filter and IsMain both
                // compare against it.
                MainCurrencyID = from_cRepo.GetMainCurrency();
                foreach (var from_c in from_cRepo.Load())
                {
                    var rates = new List<RateModel>();
                    foreach (var rate in QuataRo.Tariscope.DAL.CurrencyRates.Instance(conn).Load(from_c.ID))
                    {
                        // Only rates that convert into the main currency are kept. With main id 1,
                        // a currency holding rates to 1 and to 3 keeps only the rate to 1.
                        if (rate.ToCurrencyID == MainCurrencyID)
                        {
                            rates.Add(new RateModel
                            {
                                ID = rate.ID,
                                RecDate = rate.RateDate,
                                Rate = rate.RateValue,
                                CurrencyRateModelID = rate.CurrencyID,
                                ToCurrencyRateModelID = rate.ToCurrencyID,
                                ToCurrencyRateModelName = rate.ToCurrencyName
                            });
                        }
                    }
                    var crm = new CurrencyRateModel
                    {
                        ID = from_c.ID,
                        Name = from_c.Name,
                        Description = from_c.Description,
                        Code = from_c.Code,
                        Rates = rates,
                        IsMain = from_c.ID == MainCurrencyID
                    };
                    CurrencyRates.Add(crm);
                }
            }
            return;
        }

        public int AddRate(int CurrencyID, decimal Rate, DateTime RecDate)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // The repository takes the date before the rate, the reverse of this method's
                // parameter order.
                return QuataRo.Tariscope.DAL.CurrencyRates.Instance(conn).Add(CurrencyID, RecDate, Rate);
            }
        }

        public bool SaveRate(RateModel rm)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Maps RateModel fields onto the DAL CurrencyRate, and returns the repository's
                // success flag.
                return QuataRo.Tariscope.DAL.CurrencyRates.Instance(conn).Save(new QuataRo.Tariscope.DAL.CurrencyRate
                {
                    ID = rm.ID,
                    CurrencyID = rm.CurrencyRateModelID,
                    RateValue = rm.Rate,
                    RateDate = rm.RecDate,
                    CurrencyName = rm.CurrencyRateName,
                    ToCurrencyID = rm.ToCurrencyRateModelID,
                    ToCurrencyName = rm.ToCurrencyRateModelName
                });
            }
        }

        public RateModel GetRate(int RateID, int CurrencyRateID)
        {
            // An unknown currency id throws, because GetCurrencyRate returns null. An unknown rate
            // id within a known currency returns null.
            return GetCurrencyRate(CurrencyRateID).Rates.FirstOrDefault(x => x.ID == RateID);
        }

        public int SetupMainCurrency(int id)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                // Returns the repository's int as-is; compare it against Setup, where 0 is
                // failure.
                return CurrencyNames.Instance(conn).SetMainCurrency(id);
            }
        }

        public bool UpdateCurrencyRate(int id, DateTime dt)
        {
            // Both lookups use the cached list, so LoadCurrencyRates must have run.
            var _main = CurrencyRates.FirstOrDefault(x => x.IsMain);
            var _cur = CurrencyRates.FirstOrDefault(x => x.ID == id);
            // The main currency has no rate to itself to fetch, so it returns false.
            if (_main != null && _cur != null && _main.ID == _cur.ID)
            {
                return false;
            }

            if (_cur != null && _main != null)
            {
                int _from;
                int _to;
                // Both currency codes must parse as integers. For example, main Code "100" and
                // current Code "200" give _from 100 and _to 200; a non-numeric code returns false.
                if (int.TryParse(_main.Code, out _from) && int.TryParse(_cur.Code, out _to))
                {
                    // The NBU object is built from the main currency's name and numeric code, and
                    // is asked for the rate to the current code on date dt.
                    var nbu = new NBU(_main.Name, _from);
                    if (nbu.Load(dt))
                    {
                        decimal _rate = nbu.GetRateTo(_to);
                        // A zero or negative rate means nothing is stored and false is returned.
                        // Success requires the new record id to be above 0.
                        if (_rate > 0)
                        {
                            using (var conn = TariscopeSettings.Connection.GetConnection())
                            {
                                return (QuataRo.Tariscope.DAL.CurrencyRates.Instance(conn).Add(id, dt, _rate) > 0);
                            }
                        }
                    }
                }
            }
            return false;
        }

        #region Export

        public ExportTo Format { get; set; }

        /// <summary>
        /// Fixed at 5 to match ColumnHeaders and the switch cases below.
        /// </summary>
        public int ColumnsCount { get { return 5; } }
        /// <summary>
        /// Counts the filtered pool, not all loaded currencies.
        /// </summary>
        public int RowsCount { get { return SearchPool.Count; } }
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return typeof(int);
                case 1:
                    return typeof(string);
                case 2:
                    return typeof(string);
                case 3:
                    return typeof(string);
                case 4:
                    return typeof(decimal);
            }
            // Columns outside 0 to 4 are reported as string.
            return typeof(string);
        }
        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }
        public int GetColumnWidth(int column)
        {
            // Any Format other than the enum's default value widens every column to 200; the
            // default gives 160.
            return Format != default(ExportTo) ? 200 : 160;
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
                case 0:
                    // ToString on an int is never null, so this column always yields the number's
                    // text.
                    return SearchPool[row].ID.ToString() ?? "";
                case 1:
                    return SearchPool[row].Name ?? "";
                case 2:
                    return SearchPool[row].Description ?? "";
                case 3:
                    return SearchPool[row].Code ?? "";
                case 4:
                    return SearchPool[row].GetCurrentRate() ?? "";
            }
            // Unknown columns export as an empty cell.
            return string.Empty;
        }

        public ExportStyle GetTableStyle()
        {

            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // A row of -1 is the header row, so it is checked before SearchPool is indexed.
            if (row == -1) return Style.Value.GetHeadStyle();
            // The main currency's row is bold, matching the IsMain flag set during loading.
            if (SearchPool[row].IsMain) return Style.Value.GetBoldStyle();

            return Style.Value.GetRegularStyle();
        }

        #endregion Export
    }
}
