/*
 * Loads customer services from the database into Services, filters them into SearchPool by the
 * Search text, sorts them, and exposes SearchPool as a nine-column export table. Add, edit, rename
 * and delete calls each open their own connection and write through the DAL singletons.
 * HistoryPool holds fee history rows in memory for a service whose ID is still 0, and AddService
 * writes them once the new service row exists. Callers must run LoadCustomerServices before
 * UpdateSearchPool, and UpdateSearchPool before any export call; InitHistoryPool must run before
 * the pool methods or AddService touch HistoryPool.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CustomerServicesManager : CookieBase<CustomerServiceModel>, IExport, ITariscopeExportTable
    {
        
        /// <summary>
        /// Header texts by export column number; GetColumnName indexes this array directly, so its
        /// order must match the cases in GetCellText and GetCellType.
        /// </summary>
        public string[] ColumnHeaders = { "ID", "Name", "Description", "Code", "Period", "Tarif", "Currency", "FeeAmount", "IsActive" };
        /// <summary>
        /// Indexed by the period switch in GetCellText rather than by enum order, so Auto reads
        /// index 6 and Manual reads index 0.
        /// </summary>
        public string[] PeriodHeaders = { "Mnual", "Every day", "Every week", "Every month", "Annual", "Application", "Auto" };
        /// <summary>
        /// Shown in the tariff column in place of a tariff whose name is exactly "-".
        /// </summary>
        public string FixedTarif = "Fixed cost";
        /// <summary>
        /// Index 0 is written for an active service and index 1 for an inactive one.
        /// </summary>
        public string[] ActionString = { "Yes", "No" };

        /// <summary>
        /// Rows of the export table; it is rebuilt by UpdateSearchPool, and RowsCount, GetCellText
        /// and GetCellStyle all index into it by row.
        /// </summary>
        public List<CustomerServiceModel> SearchPool { get; private set; }
        /// <summary>
        /// Rebuilt by LoadCustomerServices; GetService, GetServiceName and GetHistory search only
        /// this list, so they see database changes only after a reload.
        /// </summary>
        public List<CustomerServiceModel> Services { get; private set; }
        /// <summary>
        /// In-memory history for an unsaved service (ServiceID 0); its IDs are local and are
        /// assigned by AddToHistoryPool, not by the database.
        /// </summary>
        public List<CustomerServiceHistoryItemModel> HistoryPool { get; set; }


        public CustomerServicesManager()
            : base("CustomerServices")
        {

        }

        public override void InitColumns()
        {
            // GetColumnVisible reads this map by position through ToArray, so the entry order here
            // must stay the same as the export column order. With these defaults, 4 of the 9
            // columns are visible.
            Columns = new Dictionary<string, bool>
            {
                {"id",false},
                {"name",true},
                {"description",false},
                {"code",true},
                {"period",false},
                {"tarif",false},
                {"currency",false},
                {"fee",true},
                {"active",true}
            };
        }

        public override List<CustomerServiceModel> Sort(List<CustomerServiceModel> list)
        {
            // Keys here are "TarifName" and "CurrencyName", not the header texts "Tarif" and
            // "Currency". An unknown or null name returns the same list unsorted. For IsActive,
            // ascending order puts false before true.
            switch (SortColumnName)
            {
                case "ID":
                    if (IsAsc)
                        return list.OrderBy(item => item.ID).ToList();
                    else
                        return list.OrderByDescending(item => item.ID).ToList();
                case "Name":
                    if (IsAsc)
                        return list.OrderBy(item => item.Name).ToList();
                    else
                        return list.OrderByDescending(item => item.Name).ToList();
                case "Description":
                    if (IsAsc)
                        return list.OrderBy(item => item.Description).ToList();
                    else
                        return list.OrderByDescending(item => item.Description).ToList();
                case "Code":
                    if (IsAsc)
                        return list.OrderBy(item => item.Code).ToList();
                    else
                        return list.OrderByDescending(item => item.Code).ToList();
                case "Period":
                    if (IsAsc)
                        return list.OrderBy(item => item.Period).ToList();
                    else
                        return list.OrderByDescending(item => item.Period).ToList();
                case "TarifName":
                    if (IsAsc)
                        return list.OrderBy(item => item.TarifName).ToList();
                    else
                        return list.OrderByDescending(item => item.TarifName).ToList();
                case "FeeAmount":
                    if (IsAsc)
                        return list.OrderBy(item => item.FeeAmount).ToList();
                    else
                        return list.OrderByDescending(item => item.FeeAmount).ToList();
                case "CurrencyName":
                    if (IsAsc)
                        return list.OrderBy(item => item.CurrencyName).ToList();
                    else
                        return list.OrderByDescending(item => item.CurrencyName).ToList();
                case "IsActive":
                    if (IsAsc)
                        return list.OrderBy(item => item.IsActive).ToList();
                    else
                        return list.OrderByDescending(item => item.IsActive).ToList();
                default:
                    return list;
            }
        }

        /// <summary>
        /// Додає нову послугу
        /// </summary>
        /// <returns>Повертає істину при успішному результаті</returns>
        public bool AddService(CustomerServiceModel csm)
        {
            // Later steps run only while res is true. Each loop overwrites res, so the final
            // result is that of the last ApplyTax or history Add. With no taxes, res keeps the
            // Save result.
            bool res = false;
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                // The row is created from the name alone and then read back by its new ID, so the
                // remaining fields are set on the stored object before the single Save.
                int id = DAL.Services.Instance(cn).Add(csm.Name);
                Service service = DAL.Services.Instance(cn).Details(id);

                service.Active = csm.IsActive;
                service.Description = csm.Description;
                service.Code = csm.Code;
                service.Period = csm.Period.ToServicePeriodEnum();
                service.PeriodEvery = csm.PeriodEvery;
                service.TarifID = csm.TarifID;
                service.CurrencyID = csm.CurrencyID;
                service.MultiplyDNs = csm.MultipleDNs;
                service.AlignToPeriod = csm.AlignToPeriod;
                service.AssumeMonthFee = csm.AssumeMonthFee;
                service.RespectDamages = csm.RespectDamages;
                service.NoNegativeCharge = csm.NoNegativeCharge;
                service.RequireDN = csm.RequireDN;
                service.PostPaid = csm.PostPaid;
                service.UseDateModifiers = csm.UseDateModifiers;

                res = DAL.Services.Instance(cn).Save(service) > 0;


                if (res)
                    foreach (int taxid in csm.Taxes)
                    {
                        res = DAL.Services.Instance(cn).ApplyTax(id, taxid);
                    }

                if (res)
                {
                    // With an empty pool, one history row with fee 0 and the fixed early FromDate
                    // below is added, so the new service still gets a starting fee entry.
                    if (HistoryPool.Count > 0)
                    {
                        foreach (CustomerServiceHistoryItemModel hist in HistoryPool)
                        {
                            res = ServiceHistory.Instance(cn).Add(id, hist.FeeAmount, hist.FromDate) > 0;
                        }
                    }
                    else
                    {
                        res = ServiceHistory.Instance(cn).Add(id, 0, new DateTime(1900, 1, 1)) > 0;
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Builds the Service from the model without reading the stored row, so every field listed
        /// is overwritten. CieseTax runs for each ID in taxes and its result is ignored. ApplyTax
        /// then runs for each ID in csm.Taxes, and res ends as the last ApplyTax result.
        /// </summary>
        public bool EditService(CustomerServiceModel csm, List<int> taxes)
        {
            bool res = false;
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                Service service = new Service
                {
                    Name = csm.Name,
                    ID = csm.ID,
                    Active = csm.IsActive,
                    Description = csm.Description,
                    Code = csm.Code,
                    Period = csm.Period.ToServicePeriodEnum(),
                    PeriodEvery = csm.PeriodEvery,
                    TarifID = csm.TarifID,
                    CurrencyID = csm.CurrencyID,
                    MultiplyDNs = csm.MultipleDNs,
                    AlignToPeriod = csm.AlignToPeriod,
                    AssumeMonthFee = csm.AssumeMonthFee,
                    RespectDamages = csm.RespectDamages,
                    NoNegativeCharge = csm.NoNegativeCharge,
                    RequireDN = csm.RequireDN,
                    PostPaid = csm.PostPaid,
                    UseDateModifiers = csm.UseDateModifiers
                };

                res = DAL.Services.Instance(cn).Save(service) > 0;

                if (res)
                {
                    foreach (int taxid in taxes)
                    {
                        DAL.Services.Instance(cn).CieseTax(csm.ID, taxid);
                    }

                    foreach (int taxid in csm.Taxes)
                    {
                        res = DAL.Services.Instance(cn).ApplyTax(csm.ID, taxid);
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Maps tariff ID to name. Dictionary.Add throws ArgumentException if Load ever returns the
        /// same ID twice.
        /// </summary>
        public Dictionary<int, string> GetTarifsList()
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                Dictionary<int, string> result = new Dictionary<int, string>();

                foreach (Tarif tarif in Tarifs.Instance(cn).Load())
                {
                    result.Add(tarif.ID, tarif.Name);
                }
                return result;
            }
        }

        /// <summary>
        /// Same mapping for services. It uses Load(false), while LoadCustomerServices uses
        /// Load(true).
        /// </summary>
        public Dictionary<int, string> GetServicesList()
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            Dictionary<int, string> result = new();

            foreach (Service service in QuataRo.Tariscope.DAL.Services.Instance(cn).Load(false))
            {
                result.Add(service.ID, service.Name);
            }
            return result;
        }

        /// <summary>
        /// ServiceID 0 means the entry lives in HistoryPool and false means no pool entry has that
        /// ID. Any other ServiceID deletes the database row by ID and leaves the cached Services
        /// history unchanged.
        /// </summary>
        public bool DeleteHistory(int ServiceID, int ID)
        {
            if (ServiceID == 0)
            {
                CustomerServiceHistoryItemModel hist = HistoryPool.FirstOrDefault(x => x.ID == ID);
                if (hist != null)
                {
                    HistoryPool.Remove(hist);
                    return true;
                }
                else
                    return false;
            }
            else
            {
                using SqlConnection cn = TariscopeSettings.Connection.GetConnection();
                return DAL.ServiceHistory.Instance(cn).Delete(ID);
            }
        }

        /// <summary>
        /// Returns null when the service is not in Services or has no history entry with that ID.
        /// ServiceID 0 looks in HistoryPool instead.
        /// </summary>
        public CustomerServiceHistoryItemModel GetHistory(int ServiceID, int ID)
        {
            if (ServiceID != 0)
            {
                CustomerServiceModel csm = Services.FirstOrDefault(x => x.ID == ServiceID);
                if (csm == null) return null;
                return csm.History.FirstOrDefault(x => x.ID == ID);
            }
            else
            {
                return HistoryPool.FirstOrDefault(x => x.ID == ID);
            }
        }

        /// <summary>
        /// Добавляє, або ж змінює запис історії даної послуги
        /// </summary>
        public int EditHistory(CustomerServiceHistoryItemModel chim)
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            // ID 0 inserts a new history row. Any other ID saves all four fields over the existing
            // row. The returned int is whatever Add or Save returns.
            return chim.ID == 0 ? ServiceHistory.Instance(cn).Add(chim.ServiceID, chim.FeeAmount, chim.FromDate) : ServiceHistory.Instance(cn).Save(new ServiceHistoryItem { ID = chim.ID, ServiceID = chim.ServiceID, FeeAmount = chim.FeeAmount, FromDate = chim.FromDate });
        }

        public int AddToHistoryPool(CustomerServiceHistoryItemModel chim)
        {
            // A model that carries an ID already in the pool replaces that entry, which is removed
            // and re-added at the end of the list. Any other ID, including 0, is treated as new.
            var check = HistoryPool.FirstOrDefault(x => x.ID == chim.ID);
            if (check == null)
            {
                // A new pool entry gets the highest ID in the pool + 1, or 1 for an empty pool.
                // An ID that is still in the pool is never reused.
                chim.ID = HistoryPool.Count == 0 ? 1 : HistoryPool.Max(x => x.ID) + 1;
            }
            else
            {
                // For example, with pool IDs 1 and 3, a new entry becomes 4, and an entry sent
                // back with ID 3 replaces the old 3.
                HistoryPool.Remove(check);
            }
            HistoryPool.Add(chim);
            return chim.ID;
        }


        /// <summary>
        /// Clears the existing list instead of replacing it, so references to HistoryPool still see
        /// the same list object.
        /// </summary>
        public void InitHistoryPool()
        {
            if (HistoryPool == null)
                HistoryPool = new();
            else
                HistoryPool.Clear();
        }

        /// <summary>
        /// Null when no cached service has this ID.
        /// </summary>
        public CustomerServiceModel GetService(int id)
        {

            return Services.FirstOrDefault(x => x.ID == id);
        }

        /// <summary>
        /// Null when the service is not cached or has no name.
        /// </summary>
        public string GetServiceName(int id)
        {

            return Services.FirstOrDefault(x => x.ID == id)?.Name;
        }

        public bool IsExistEveryDayWithCalndar()
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            // Queries the database rather than Services. It is true if at least one service has
            // the EveryDay period with UseDateModifiers set.
            return DAL.Services.Instance(cn).Load(false).Where(x => x.Period == ServicePeriodEnum.EveryDay && x.UseDateModifiers == true).Count() > 0;
        }

        public bool IsExistThisYearCalendar()
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            DateServicesModifiers dsm = new(cn);

            // Uses the year of the server's local clock.
            return dsm.Load(DateTime.Now.Year).Count > 0;
        }

        public int RenameService(int id, string newName)
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            // Reads the stored row and changes only its name, so the other fields are saved as
            // they are. Returns Save's result.
            Service srv = DAL.Services.Instance(cn).Details(id);
            srv.Name = newName;

            return DAL.Services.Instance(cn).Save(srv);
        }

        public bool DeleteService(int id)
        {
            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            return DAL.Services.Instance(cn).Delete(id);
        }

        /// <summary>
        /// Rebuilds Services from scratch. For each service it runs three more DAL calls (fee,
        /// history, taxes), then LoadNames fills display names over the same connection before it
        /// is disposed.
        /// </summary>
        public void LoadCustomerServices()
        {
            if (Services == null)
                Services = new();
            else
                Services.Clear();

            using SqlConnection cn = TariscopeSettings.Connection.GetConnection();

            foreach (var service in DAL.Services.Instance(cn).Load(true))
            {
                decimal feeAmount;
                try
                {
                    // new DateTime() is DateTime.MinValue. Any exception from the lookup is
                    // swallowed and leaves the fee at -1, which then appears as "-1" in the
                    // export.
                    feeAmount = DAL.Services.Instance(cn).GetFeeAmount(service.ID, new DateTime());
                }
                catch
                {
                    feeAmount = -1;
                }

                List<CustomerServiceHistoryItemModel> Histories = new();

                foreach (ServiceHistoryItem item in DAL.Services.Instance(cn).GetHistory(service.ID))
                {
                    Histories.Add(new CustomerServiceHistoryItemModel { ID = item.ID, ServiceID = item.ServiceID, FromDate = item.FromDate, FeeAmount = item.FeeAmount });
                }

                List<int> taxes = new();
                foreach (Tax tax in DAL.Services.Instance(cn).GetTaxes(service.ID))
                {
                    taxes.Add(tax.ID);
                }

                Services.Add(new CustomerServiceModel()
                {
                    ID = service.ID,
                    CurrencyID = service.CurrencyID,
                    TarifID = service.TarifID,
                    Name = service.Name,
                    Description = service.Description,
                    Code = service.Code,
                    Period = service.Period.ToCustomerServicesPeriod(),
                    FeeAmount = feeAmount,
                    IsActive = service.Active,
                    PeriodEvery = service.PeriodEvery,
                    MultipleDNs = service.MultiplyDNs,
                    AlignToPeriod = service.AlignToPeriod,
                    AssumeMonthFee = service.AssumeMonthFee,
                    NoNegativeCharge = service.NoNegativeCharge,
                    RespectDamages = service.RespectDamages,
                    RequireDN = service.RequireDN,
                    PostPaid = service.PostPaid,
                    History = Histories,
                    Taxes = taxes,
                    UseDateModifiers = service.UseDateModifiers
                });
            }
            // Must run after the loop, because it walks the finished Services list to fill
            // TarifName and CurrencyName.
            LoadNames(cn);
        }


        /// <summary>
        /// A null or whitespace Search copies every service. Otherwise a case-insensitive substring
        /// match on name, description or code is used, so "net" matches a service named "Internet".
        /// </summary>
        public void UpdateSearchPool()
        {
            if (SearchPool == null)
                SearchPool = new();
            else
                SearchPool.Clear();

            foreach (var item in Services)
            {
                bool byName = false;
                bool byDesc = false;
                bool byCode = false;

                if (string.IsNullOrWhiteSpace(Search))
                    byName = true;
                else
                {
                    byName = item.Name.ToLower().Contains(Search.ToLower());
                    byDesc = item.Description.ToLower().Contains(Search.ToLower());
                    byCode = item.Code.ToLower().Contains(Search.ToLower());
                }

                if (byName || byDesc || byCode)
                    SearchPool.Add(item);
            }
        }

        public void LoadNames(SqlConnection cn)
        {
            foreach (var item in Services)
            {
                // Reloads the full tariff list for every service. Both names stay null when no
                // match is found, and the tariff cell then shows an empty string.
                item.TarifName = Tarifs.Instance(cn).Load().FirstOrDefault(x => x.ID == item.TarifID)?.Name;
                item.CurrencyName = CurrencyNames.Instance(cn).Details(item.CurrencyID)?.Name;
            }
        }

        /// <summary>
        /// Gives an HTML attribute value: "hidden" when the flag is false and empty otherwise.
        /// </summary>
        public static string BoolToHidden(bool boolean) => boolean ? "" : "hidden";
        /// <summary>
        /// Gives "checked" when the flag is true and empty otherwise.
        /// </summary>
        public static string BoolToChecked(bool boolean) => boolean ? "checked" : "";

        public string Search { get; set; }

        /// <summary>
        /// The style wrapper is created on first access by any of the style getters.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public int ColumnsCount => 9;
        /// <summary>
        /// Throws if SearchPool has not yet been built by UpdateSearchPool.
        /// </summary>
        public int RowsCount => SearchPool.Count;
        public ExportTo Format { get; set; }

        /// <summary>
        /// Column 1 (Name) falls to the default and is typed as string.
        /// </summary>
        public Type GetCellType(int row, int column) => column switch
        {
            0 => typeof(int),
            2 => typeof(string),
            3 => typeof(string),
            4 => typeof(CustomerServicesPeriod),
            5 => typeof(string),
            6 => typeof(string),
            7 => typeof(decimal),
            8 => typeof(bool),
            _ => typeof(string),
        };

        public string GetColumnName(int column) => ColumnHeaders[column];

        /// <summary>
        /// A non-default Format gives a fixed width of 250. Otherwise 800 is split by integer
        /// division over the visible columns, so the 4 default visible columns give 200 each. With
        /// no visible column this divides by zero.
        /// </summary>
        public int GetColumnWidth(int column) => Format != default(ExportTo) ? 250 : 800 / Columns.Count(x => x.Value);
        public int GetColumnHeadersHeight() => 30;

        /// <summary>
        /// Depends on the Columns entry order matching the column numbers.
        /// </summary>
        public bool GetColumnVisible(int column) => Columns.ToArray()[column].Value;

        public bool GetRowVisible(int row) => true;

        public int GetRowHeight(int row) => 20;

        /// <summary>
        /// The tariff column shows an empty string for a blank name and FixedTarif for "-".
        /// FeeAmount uses the current culture's default decimal format. A column outside 0–8
        /// returns an empty string.
        /// </summary>
        public string GetCellText(int row, int column) => column switch
        {
            0 => $"{SearchPool[row].ID}",
            1 => $"{SearchPool[row].Name}",
            2 => $"{SearchPool[row].Description}",
            3 => $"{SearchPool[row].Code}",
            4 => SearchPool[row].Period switch
            {
                CustomerServicesPeriod.Auto => PeriodHeaders[6],
                CustomerServicesPeriod.Manual => PeriodHeaders[0],
                CustomerServicesPeriod.EveryDay => PeriodHeaders[1],
                CustomerServicesPeriod.EveryWeek => PeriodHeaders[2],
                CustomerServicesPeriod.EveryMonth => PeriodHeaders[3],
                CustomerServicesPeriod.EveryYear => PeriodHeaders[4],
                CustomerServicesPeriod.Application => PeriodHeaders[5],
                _ => string.Empty,
            },
            5 => string.IsNullOrWhiteSpace(SearchPool[row].TarifName)
            ? ""
            : SearchPool[row].TarifName == "-"
            ? FixedTarif
            : SearchPool[row].TarifName,
            6 => $"{SearchPool[row].CurrencyName}",
            7 => $"{SearchPool[row].FeeAmount}",
            8 => SearchPool[row].IsActive ? ActionString[0] : ActionString[1],
            _ => string.Empty,
        };

        public ExportStyle GetTableStyle() => Style.Value.GetRegularStyle();

        /// <summary>
        /// Row -1 is the header row. Services with the Auto period get the opacity style, and all
        /// other rows get the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column) =>
            row == -1 ? Style.Value.GetHeadStyle() :
            SearchPool[row].Period == CustomerServicesPeriod.Auto ?
            Style.Value.GetOpacityStyle() : Style.Value.GetRegularStyle();
    }
}
