/*
 * Manages customer service bundles for a web administration page: it loads, searches, sorts,
 * creates, edits and deletes bundles and their services, charges or deactivates bundles for an
 * abonent, and exposes a loaded list as a five-column export table. Every data method opens its
 * own connection, hands it to a DAL singleton-style accessor through Instance, and disposes it
 * before returning. Services in a bundle store an open start or end as the sentinel dates
 * 1900-01-01 and 3000-01-01, which are turned into and out of the FromEnabled and ToEnabled flags.
 * ProcessNew gives unsaved services a temporary negative ID, and AddBundle does not carry that ID
 * into the database.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json.Linq;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CustomerServicesBundlesManager : CookieBase<Bundle>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Column captions for the export, indexed by column number; their order must match the
        /// cases in GetCellText.
        /// </summary>
        public string[] Headers = new string[5] { "Name", "Code", "Description", "Services", "ID" };

        /// <summary>
        /// The style wrapper is created only on first access to Value, which happens in
        /// GetTableStyle or GetCellStyle.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        /// <summary>
        /// Passes a fixed name to the base class; no other setup is done.
        /// </summary>
        public CustomerServicesBundlesManager() : base("CustomerServicesBundles")
        {
        }

        public override void InitColumns()
        {
            // No toggleable columns are registered, so the dictionary starts empty.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// Sorts by the column name held in SortColumnName, ascending or descending per IsAsc, and
        /// returns a new list; an unknown name returns the same list instance unsorted.
        /// </summary>
        public override List<Bundle> Sort(List<Bundle> list)
        {
            switch (SortColumnName)
            {
                case "Name":
                    if (IsAsc)
                        return list.OrderBy(item => item.Name).ToList();
                    else
                        return list.OrderByDescending(item => item.Name).ToList();
                case "Code":
                    if (IsAsc)
                        return list.OrderBy(item => item.Code).ToList();
                    else
                        return list.OrderByDescending(item => item.Code).ToList();
                case "Description":
                    if (IsAsc)
                        return list.OrderBy(item => item.Description).ToList();
                    else
                        return list.OrderByDescending(item => item.Description).ToList();
                // The key here is "ServicesCount", so a caller must pass that name and not the
                // export header "Services".
                case "ServicesCount":
                    if (IsAsc)
                        return list.OrderBy(item => item.ServicesCount).ToList();
                    else
                        return list.OrderByDescending(item => item.ServicesCount).ToList();
                case "ID":
                    if (IsAsc)
                        return list.OrderBy(item => item.ID).ToList();
                    else
                        return list.OrderByDescending(item => item.ID).ToList();
                default:
                    return list;
            }
        }

        /// <summary>
        /// Loads every bundle from the database, then filters in memory with Search, so filtering
        /// never reaches SQL.
        /// </summary>
        public List<Bundle> Load(string search)
        {
            var LoadedBundles = new List<Bundle>();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                LoadedBundles = Bundles.Instance(connection).Load();
            }

            return Search(LoadedBundles, search);
        }

        public List<Bundle> Search(List<Bundle> list, string search)
        {
            // A null, empty or whitespace-only search returns the input list unchanged.
            if (string.IsNullOrWhiteSpace(search))
            {
                return list;
            }
            else
            {
                var results = new List<Bundle>();
                // Both sides are lower-cased, so matching is a case-insensitive substring test;
                // for example "int" matches a Name of "Internet" or a Code of "INT01".
                var lowerSearch = search.ToLower();
                foreach (var item in list)
                {
                    // A bundle is kept if any one of Name, Code or Description contains the term.
                    if (item.Name.ToLower().Contains(lowerSearch) ||
                        item.Code.ToLower().Contains(lowerSearch) ||
                        item.Description.ToLower().Contains(lowerSearch))
                    {
                        results.Add(item);
                    }
                }
                return results;
            }
        }

        public List<ChargedBundle> GetForAbonent(int AbonentID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                return Bundles.Instance(conn).GetCharged(AbonentID);
            }
        }

        public bool DeleteBundle(int ID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Bundles.Instance(connection).Delete(ID);
            }
        }

        /// <summary>
        /// Services is set to an empty list so that a new-bundle form can iterate it without a null
        /// check.
        /// </summary>
        public Bundle GetEmptyBundle()
        {
            var model = new Bundle();
            model.Services = new List<ServiceInBundle>();
            return model;
        }

        public Bundle GetBundle(int id)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                return Bundles.Instance(connection).Details(id);
            }
        }

        /// <summary>
        /// Converts the disabled date flags to the sentinel dates, inserts the service row, and
        /// stores the returned ID on the new object before it is used.
        /// </summary>
        public void AddService(ServiceInBundleFullModel model)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                var nSVC = new ServiceInBundle()
                {
                    Amount = model.Amount,
                    ServiceID = model.ServiceID,
                    ConnectionDate = model.FromEnabled ? model.ConnectionDate : new DateTime(1900, 1, 1),
                    DisconnectDate = model.ToEnabled ? model.DisconnectDate : new DateTime(3000, 1, 1)
                };
                nSVC.ID = BDL.AddService(model.BundleID, nSVC);
                // Details is read only after the insert, and the charge step receives the new
                // service with its database ID.
                BDL.ChargeService(BDL.Details(model.BundleID), nSVC);
            }

        }

        /// <summary>
        /// Builds one full model per stored service, adding the service name and fee, so each
        /// service costs two extra lookups on the same connection.
        /// </summary>
        public List<ServiceInBundleFullModel> GetServicesInBundle(int BundleID)
        {
            var result = new List<ServiceInBundleFullModel>();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var SVCS = DAL.Services.Instance(connection);
                foreach (var svcInBndl in Bundles.Instance(connection).LoadServices(BundleID))
                {
                    result.Add(new ServiceInBundleFullModel()
                    {
                        ID = svcInBndl.ID,
                        BundleID = svcInBndl.BundleID,
                        ServiceID = svcInBndl.ServiceID,
                        Amount = svcInBndl.Amount,
                        ConnectionDate = svcInBndl.ConnectionDate,
                        DisconnectDate = svcInBndl.DisconnectDate,
                        Name = SVCS.Details(svcInBndl.ServiceID).Name,
                        FeeAmount = SVCS.GetFeeAmount(svcInBndl.ServiceID, new DateTime(0)),
                        FromEnabled = (svcInBndl.ConnectionDate != new DateTime(1900, 1, 1)),
                        ToEnabled = (svcInBndl.DisconnectDate != new DateTime(3000, 1, 1))
                    });
                }
            }
            return result;
        }

        /// <summary>
        /// ServiceID is compared with the row's ID, not with its ServiceID field; returns null when
        /// no row matches.
        /// </summary>
        public ServiceInBundleFullModel GetServiceInBundle(int BundleID, int ServiceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var SvcInBNDL = Bundles.Instance(connection).LoadServices(BundleID).FirstOrDefault(x => x.ID == ServiceID);
                if (SvcInBNDL == null) return null;
                // Unlike GetServicesInBundle, FeeAmount is not filled here.
                return new ServiceInBundleFullModel()
                {
                    ID = SvcInBNDL.ID,
                    Name = DAL.Services.Instance(connection).Details(SvcInBNDL.ServiceID).Name,
                    BundleID = SvcInBNDL.BundleID,
                    ServiceID = SvcInBNDL.ServiceID,
                    Amount = SvcInBNDL.Amount,
                    ConnectionDate = SvcInBNDL.ConnectionDate,
                    DisconnectDate = SvcInBNDL.DisconnectDate,
                    FromEnabled = (SvcInBNDL.ConnectionDate != new DateTime(1900, 1, 1)),
                    ToEnabled = (SvcInBNDL.DisconnectDate != new DateTime(3000, 1, 1))
                }; ;
            }
        }

        /// <summary>
        /// Returns service ID to name pairs for a selection list; Dictionary.Add throws if Load
        /// returns the same ID twice.
        /// </summary>
        public Dictionary<int, string> GetCustomerService()
        {
            var dic = new Dictionary<int, string>();
            using (SqlConnection con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var svc in DAL.Services.Instance(con).Load(false))
                {
                    // Services billed automatically (Auto) are excluded; only the remaining periods
                    // can go into a bundle.
                    if (svc.Period != ServicePeriodEnum.Auto)
                    {
                        dic.Add(svc.ID, svc.Name);
                    }

                }
            }
            return dic;
        }

        /// <summary>
        /// Prepares an unsaved service for display by filling its name and fee and giving it a
        /// temporary ID.
        /// </summary>
        public ServiceInBundleFullModel ProcessNew(ServiceInBundleFullModel model)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var SVCS = DAL.Services.Instance(connection);
                model.Name = SVCS.Details(model.ServiceID).Name;
                model.FeeAmount = SVCS.GetFeeAmount(model.ServiceID, new DateTime(0));
                // Ticks is cast to int before the division by 17, so the seed comes from the low
                // 32 bits of the tick count.
                var rng = new Random((int)DateTime.Now.Ticks / 17);
                // Next(1000) yields 0 to 999, so the ID falls in -2000 to -1001; for example 437
                // gives -1563. Being negative, it cannot collide with positive database IDs.
                model.ID = rng.Next(1000) - 2000;
            }
            return model;
        }

        /// <summary>
        /// Applies the same sentinel conversion as AddService, saves the row, then passes the
        /// bundle's details, read after the save, with the updated row to UpdateService.
        /// </summary>
        public void UpdateService(ServiceInBundleFullModel model)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                var updatedService = new ServiceInBundle()
                {
                    ID = model.ID,
                    BundleID = model.BundleID,
                    ServiceID = model.ServiceID,
                    Amount = model.Amount,
                    ConnectionDate = model.FromEnabled ? model.ConnectionDate : new DateTime(1900, 1, 1),
                    DisconnectDate = model.ToEnabled ? model.DisconnectDate : new DateTime(3000, 1, 1)
                };
                BDL.SaveService(updatedService);
                BDL.UpdateService(BDL.Details(model.BundleID), updatedService);
            }
        }

        /// <summary>
        /// Looks up the row by its ID within the bundle; if none matches, null is passed on to
        /// DeactivateService.
        /// </summary>
        public void DeleteService(int BundleID, int ServiceID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                BDL.DeactivateService(BDL.Details(BundleID), BDL.LoadServices(BundleID).FirstOrDefault(x => x.ID == ServiceID));
            }
        }

        public void UpdateBundle(Bundle model)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Bundles.Instance(connection).Save(model);
            }
        }

        /// <summary>
        /// The ID returned by Add is written back into model before the services are inserted under
        /// it; each service's own ID, possibly a temporary negative one, is not copied.
        /// </summary>
        public void AddBundle(Bundle model, List<ServiceInBundleFullModel> services)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                model.ID = BDL.Add(model);
                foreach (var svc in services)
                {
                    BDL.AddService(model.ID, new ServiceInBundle()
                    {
                        Amount = svc.Amount,
                        ServiceID = svc.ServiceID,
                        ConnectionDate = svc.FromEnabled ? svc.ConnectionDate : new DateTime(1900, 1, 1),
                        DisconnectDate = svc.ToEnabled ? svc.DisconnectDate : new DateTime(3000, 1, 1)
                    });
                }
            }
        }

        /// <summary>
        /// Key 0 with an empty string comes first as the blank choice; Dictionary.Add throws if a
        /// loaded DN also has ID 0.
        /// </summary>
        public Dictionary<int, string> GetDNs(int AbonentID)
        {
            var dic = new Dictionary<int, string>() { { 0, "" } };
            using (SqlConnection con = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var DN in DNs.Instance(con).Load(AbonentID, false))
                {
                    dic.Add(DN.ID, DN.fc);
                }
            }
            return dic;
        }

        /// <summary>
        /// Records the bundle charge, then creates one abonent service per service in the bundle,
        /// each with that service's amount and date range and the shared description.
        /// </summary>
        public void ChargeBundle(int AbonentID, int BundleID, int DNID, string Description)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                var SVC = AbonentServices.Instance(connection);
                var Bundle = BDL.Details(BundleID);
                BDL.ChargeBundle(AbonentID, Bundle);
                
                // DN?.ID leaves DNID null when Details returns no DN.
                var DN = DNs.Instance(connection).Details(DNID);
                foreach (var svc in Bundle.Services)
                {
                    var aSvc = new AbonentService()
                    {
                        AbonentID = AbonentID,
                        BundleID = Bundle.ID,
                        Amount = svc.Amount,
                        Description = Description,
                        DNID = DN?.ID,
                        FromDate = svc.ConnectionDate,
                        ToDate = svc.DisconnectDate
                    };
                    // Add creates the row and returns its ID; Save then writes the remaining
                    // fields, so the ID must be set first.
                    aSvc.ID = SVC.Add(AbonentID, svc.ServiceID);
                    SVC.Save(aSvc);
                }
            }
        }

        /// <summary>
        /// Same as ChargeBundle, except From and To let caller dates replace each service's own
        /// start or end; with From true and To false, every service starts at DTFrom and keeps its
        /// own end date.
        /// </summary>
        public void ChargeBundlePlus(int AbonentID, int BundleID, int DNID, string Description, bool From, bool To, DateTime DTFrom, DateTime DTTo)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                var SVC = AbonentServices.Instance(connection);
                var Bundle = BDL.Details(BundleID);
                BDL.ChargeBundle(AbonentID, Bundle);
                var DN = DNs.Instance(connection).Details(DNID);
                foreach (var svc in Bundle.Services)
                {
                    var aSvc = new AbonentService()
                    {
                        AbonentID = AbonentID,
                        BundleID = Bundle.ID,
                        Amount = svc.Amount,
                        Description = Description,
                        DNID = DN?.ID,
                        FromDate = From ? DTFrom : svc.ConnectionDate,
                        ToDate = To ? DTTo : svc.DisconnectDate
                    };
                    aSvc.ID = SVC.Add(AbonentID, svc.ServiceID);
                    SVC.Save(aSvc);
                }
            }
        }

        /// <summary>
        /// Finds the bundle among those charged to the abonent by ID; if none matches, null is
        /// passed to DeactivateBundle.
        /// </summary>
        public void DeactivateBundle(int AbonentID, int BundleID)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var BDL = Bundles.Instance(connection);
                BDL.DeactivateBundle(BDL.GetCharged(AbonentID).FirstOrDefault(x => x.ID == BundleID));
            }
        }

        /// <summary>
        /// Must be set before export, since RowsCount and GetCellText read it directly.
        /// </summary>
        public List<Bundle> ForExport { get; set; }
        public ExportTo Format { get; set; }
        /// <summary>
        /// Fixed at five, matching the length of Headers and the cases in GetCellText.
        /// </summary>
        public int ColumnsCount => 5;
        public int RowsCount => ForExport.Count;

        /// <summary>
        /// Column 3 holds ServicesCount, so it is the only numeric column; all others are text.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            return column switch
            {
                3 => typeof(int),
                _ => typeof(string),
            };
        }

        public string GetColumnName(int column)
        {
            // Indexes Headers directly, so a column outside 0 to 4 throws.
            return Headers[column];
        }

        public int GetColumnWidth(int column)
        {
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

        /// <summary>
        /// Null text fields become empty strings, and numbers are written with ToString; columns
        /// outside 0 to 4 yield an empty cell.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            return column switch
            {
                0 => ForExport[row].Name ?? string.Empty,
                1 => ForExport[row].Code ?? string.Empty,
                2 => ForExport[row].Description ?? string.Empty,
                3 => ForExport[row].ServicesCount.ToString(),
                4 => ForExport[row].ID.ToString(),
                _ => string.Empty
            };
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// A row index of -1 gets the head style and every other row the regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            return row switch
            {
                -1 => Style.Value.GetHeadStyle(),
                _ => Style.Value.GetRegularStyle()
            };
        }
    }

}
