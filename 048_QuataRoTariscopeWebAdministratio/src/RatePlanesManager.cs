/*
 * Loads rate plans and their services from the database into RatePlans, filters them into
 * SearchPool by search text, and serves SearchPool as a six-column table for export. Services for
 * a plan that has no database id yet (PlaneID 0) are held in ServicesPool under local IDs, and
 * AddRatePlane writes them out once the new plan has an id. Each database operation opens its own
 * connection from TariscopeSettings. Attributes and Services are static, so every instance shares
 * what LoadAttributes and LoadServices fill in. LoadRatePlans has to run before UpdateSearchPool,
 * GetRatePlane, GetRatePlaneName or any call that reloads a plan's services, because these read
 * RatePlans without a null check.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class RatePlanesManager : CookieBase<RatePlaneModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// In-memory copy of every plan, filled by LoadRatePlans; each lookup by id and each
        /// service reload works on this list.
        /// </summary>
        public List<RatePlaneModel> RatePlans { get; private set; }
        /// <summary>
        /// Plans that match Search, rebuilt by UpdateSearchPool; the export members read their rows
        /// from here.
        /// </summary>
        public List<RatePlaneModel> SearchPool { get; private set; }
        /// <summary>
        /// Services added to a plan before it is saved, keyed by local IDs that AddService assigns.
        /// </summary>
        public List<RatePlaneServiceModel> ServicesPool { get; private set; }
        public static List<string> Attributes { get; private set; }
        public static Dictionary<int, string> Services { get; private set; }
        public string Search { get; set; }
        /// <summary>
        /// Positions here follow the column indexes in GetCellText and GetCellType, and the order
        /// of the entries in Columns.
        /// </summary>
        public string[] ColumnHeaders = new string[]
        {
            "ID", "Name", "Description", "Services included", "Usage count", "Attribute"
        };
        /// <summary>
        /// The style wrapper is created on first use by the export style methods.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public RatePlanesManager() : base("RatePlanes")
        {
        }

        public override void InitColumns()
        {
            // Visibility flag per column. GetColumnVisible reads these by position, so they are
            // listed in the same order as ColumnHeaders.
            Columns = new Dictionary<string, bool>
            {
                { "id", false },
                { "name", true },
                { "description", false },
                { "servicesCount", true },
                { "subscribers", true },
                { "attribute", false }
            };
        }

        public override List<RatePlaneModel> Sort(List<RatePlaneModel> list)
        {
            // Sorts by model property name. An unknown or null SortColumnName returns the same
            // list instance unsorted.
            switch (SortColumnName)
            {
                case "ID": return !IsAsc ? list.OrderByDescending(item => item.ID).ToList() : list.OrderBy(item => item.ID).ToList();
                case "Name": return !IsAsc ? list.OrderByDescending(item => item.Name).ToList() : list.OrderBy(item => item.Name).ToList();
                case "Description": return !IsAsc ? list.OrderByDescending(item => item.Description).ToList() : list.OrderBy(item => item.Description).ToList();
                case "ServicesInclude": return !IsAsc ? list.OrderByDescending(item => item.ServicesInclude).ToList() : list.OrderBy(item => item.ServicesInclude).ToList();
                case "Subscribers": return !IsAsc ? list.OrderByDescending(item => item.Subscribers).ToList() : list.OrderBy(item => item.Subscribers).ToList();
                case "Attribute": return !IsAsc ? list.OrderByDescending(item => item.Attribute).ToList() : list.OrderBy(item => item.Attribute).ToList();
            }

            return list;
        }

        /// <summary>
        /// Creates the plan by name first, because Add only takes the name. The new id is then used
        /// to load the full row, fill in the remaining fields and attach buffered services. If Add
        /// returns 0 or less, that value is returned and nothing else is written.
        /// </summary>
        public int AddRatePlane(RatePlaneModel rmp)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Planes planes = Planes.Instance(connection);
                int id = planes.Add(rmp.Name);
                
                if (id > 0)
                {
                    Plane plane = planes.Details(id);
                    plane.Description = rmp.Description;
                    plane.Attribute = rmp.Attribute;

                    // Giving each buffered service the new plan id makes AddService take its
                    // database branch instead of buffering again. ServicesPool keeps these entries
                    // afterwards; ClearServicePool empties it.
                    if (ServicesPool != null && ServicesPool.Count > 0)
                    {
                        foreach(var service in ServicesPool)
                        {
                            service.PlaneID = id;
                            AddService(service);
                        }
                    }

                    // The attribute text is also stored under "PlanAttribute", which is where
                    // LoadAttributes reads its values from.
                    if (!string.IsNullOrWhiteSpace(plane.Attribute))
                    {
                        SaveAttribute(plane.Attribute);
                    }

                    return planes.Save(plane);
                }

                return id;
            }
        }

        /// <summary>
        /// Loads the stored plan, overwrites its name, description and attribute, and returns
        /// Save's result. Services and the cached RatePlans entry are left as they are.
        /// </summary>
        public int EditRatePlane(RatePlaneModel rmp)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Plane plane = Planes.Instance(connection).Details(rmp.ID);
                plane.Name = rmp.Name;
                plane.Description = rmp.Description;
                plane.Attribute = rmp.Attribute;

                if (!string.IsNullOrWhiteSpace(plane.Attribute))
                {
                    SaveAttribute(plane.Attribute);
                }
                
                return Planes.Instance(connection).Save(plane);
            }
        }

        /// <summary>
        /// A PlaneID other than 0 means the plan exists, so the service is written at once. Add
        /// takes only the plan and service ids, so the dates, description and amount are set on the
        /// loaded row and saved afterwards. A PlaneID of 0 buffers the service in ServicesPool.
        /// </summary>
        public bool AddService(RatePlaneServiceModel rpsm)
        {
            if(rpsm.PlaneID != 0)
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    PlaneServices planeServices = new PlaneServices(connection);
                    int id = planeServices.Add(rpsm.PlaneID, rpsm.ServiceID);
                    PlaneService ps = planeServices.Details(id);
                    ps.FromDate = rpsm.From;
                    ps.ToDate = rpsm.To;
                    ps.Description = rpsm.Description;
                    ps.Amount = rpsm.Amount;
                    return planeServices.Save(ps);
                }
            }
            else
            {
                if (ServicesPool == null)
                {
                    ServicesPool = new List<RatePlaneServiceModel>();
                }

                // Unsaved services get local IDs one above the highest ID in the pool. With IDs 1
                // and 3 buffered, the next one gets ID 4. These IDs only apply inside ServicesPool until
                // the plan is saved.
                rpsm.ID = ServicesPool.Count == 0 ? 1 : ServicesPool.Max(x => x.ID) + 1;
                ServicesPool.Add(rpsm);
            }

            return true;
        }

        /// <summary>
        /// Buffered services are replaced in place by local ID. Stored services are deleted and
        /// inserted again, so the row gets a new database ID. On success the plan's cached services
        /// are reloaded from the database.
        /// </summary>
        public bool EditService(RatePlaneServiceModel rpsm)
        {
            if(rpsm.PlaneID == 0)
            {
                if (ServicesPool == null || ServicesPool.Count == 0)
                    return false;

                // The local ID that AddService assigned finds the entry to replace.
                int index = ServicesPool.FindIndex(x => x.ID == rpsm.ID);
                ServicesPool[index] = rpsm;
                return true;
            }
            else
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    PlaneServices planeServices = new PlaneServices(connection);
                    planeServices.Delete(rpsm.ID);
                    int id = planeServices.Add(rpsm.PlaneID, rpsm.ServiceID);
                    PlaneService ps = planeServices.Details(id);
                    ps.FromDate = rpsm.From;
                    ps.ToDate = rpsm.To;
                    ps.Description = rpsm.Description;
                    ps.Amount = rpsm.Amount;
                    var result = planeServices.Save(ps);

                    if(result)
                        ReloadService(rpsm.PlaneID);

                    return result;
                }
            }
        }

        /// <summary>
        /// Clears and refills the static Attributes list with the values stored under
        /// "PlanAttribute", which SaveAttribute adds to.
        /// </summary>
        public void LoadAttributes()
        {
            if (Attributes == null)
                Attributes = new List<string>();
            else
                Attributes.Clear();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var attributes = new Dictionary(connection).Details(-1, "PlanAttribute");
                foreach (var attr in attributes)
                {
                    Attributes.Add(attr.Value);
                }
            }
        }

        /// <summary>
        /// Rebuilds RatePlans from the database. Each plan's services come from a separate
        /// PlaneServices query, so one plan costs one extra query.
        /// </summary>
        public void LoadRatePlans()
        {
            if (RatePlans == null)
                RatePlans = new List<RatePlaneModel>();
            else
                RatePlans.Clear();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var plans = Planes.Instance(connection);
                var planes = plans.Load();
                
                foreach (var plan in planes)
                {
                    var services = new List<RatePlaneServiceModel>();
                    var planeServices = new PlaneServices(connection).Load(plan.ID);

                    foreach(var service in planeServices)
                    {
                        // The same mapping as in ReloadService, with FromDate and ToDate becoming
                        // From and To.
                        services.Add(new RatePlaneServiceModel
                        {
                            ID = service.ID,
                            PlaneID = service.PlaneID,
                            ServiceID = service.ServiceID,
                            Description = service.Description,
                            Amount = service.Amount,
                            Name = service.ServiceName,
                            From = service.FromDate,
                            To = service.ToDate
                        });
                    }

                    // ServicesInclude and Subscribers are the stored ServicesCount and DNsCount,
                    // not counts taken from the services list built above.
                    RatePlans.Add(new RatePlaneModel
                    {
                        ID = plan.ID,
                        Name = plan.Name,
                        Description = plan.Description,
                        ServicesInclude = plan.ServicesCount,
                        Attribute = plan.Attribute,
                        Subscribers = plan.DNsCount,
                        Services = services
                    });
                }
            }
        }

        /// <summary>
        /// Rebuilds SearchPool from RatePlans. An empty or whitespace Search keeps every plan.
        /// Otherwise a plan is kept if its name or description contains the text, ignoring case:
        /// "gold" matches a plan named "Gold Plus".
        /// </summary>
        public void UpdateSearchPool()
        {
            if (SearchPool == null)
                SearchPool = new List<RatePlaneModel>();
            else
                SearchPool.Clear();

            foreach (var plan in RatePlans)
            {
                bool nameResult = false, descriptionResult = false;
                // With no search text only nameResult is set, which is enough to add every plan.
                if (string.IsNullOrWhiteSpace(Search))
                {
                    nameResult = true;
                }
                else
                {
                    nameResult = plan.Name.ToLower().Contains(Search.ToLower());
                    descriptionResult = plan.Description.ToLower().Contains(Search.ToLower());
                }

                if(nameResult || descriptionResult)
                    SearchPool.Add(plan);
            }
        }

        /// <summary>
        /// Looks in the cached RatePlans only and returns null when no plan has that id.
        /// </summary>
        public string GetRatePlaneName(int id)
        {
            var result = RatePlans.FirstOrDefault(x => x.ID == id);
            return result?.Name;
        }

        /// <summary>
        /// Changes only the stored name; the cached RatePlans entry keeps the old name until
        /// LoadRatePlans runs again.
        /// </summary>
        public int RenameRatePlane(int id, string newName)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                Plane plane = Planes.Instance(connection).Details(id);
                plane.Name = newName;
                return Planes.Instance(connection).Save(plane);
            }
        }

        /// <summary>
        /// A plan whose DNsCount is above 0 is not deleted and false is returned. DNsCount is the
        /// same value shown as Subscribers.
        /// </summary>
        public bool DeleteRatePlane(int id)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                if (Planes.Instance(connection).Details(id).DNsCount > 0)
                    return false;

                return Planes.Instance(connection).Delete(id);
            }
        }

        /// <summary>
        /// With reloadServices true, the cached plan's services are read again from the database
        /// before the plan is returned. Otherwise the cached plan or null is returned.
        /// </summary>
        public RatePlaneModel GetRatePlane(int id, bool reloadServices = false)
        {
            return reloadServices ? ReloadService(id) : RatePlans.FirstOrDefault(x => x.ID == id);
        }

        /// <summary>
        /// Replaces the static Services map with the service names by id. Dictionary.Add throws if
        /// the loaded list holds the same ID twice.
        /// </summary>
        public void LoadServices()
        {
            Services = new Dictionary<int, string>();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var services = QuataRo.Tariscope.DAL.Services.Instance(connection);
                var list = services.Load(true);
                
                foreach(var service in list)
                {
                    Services.Add(service.ID, service.Name);
                }
            }
        }

        /// <summary>
        /// Buffered services are removed by local ID. A missing ID gives index -1, and a null pool
        /// throws; either exception is caught and reported as false. Stored services are deleted by
        /// database ID, and the plan's cached services are reloaded on success.
        /// </summary>
        public bool DeleteService(int ID, int PlaneID)
        {
            if (PlaneID == 0)
            {
                try
                {
                    int index = ServicesPool.FindIndex(x => x.ID == ID);
                    ServicesPool.RemoveAt(index);
                }
                catch
                {
                    return false;
                }

                return true;
            }
            else
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    var result = new PlaneServices(connection).Delete(ID);
                    if(result)
                        ReloadService(PlaneID);

                    return result;
                }
            }
        }

        /// <summary>
        /// A PlaneID of 0 looks in ServicesPool and returns null if the local ID is absent.
        /// Otherwise the service row is read from the database and mapped to a new model.
        /// </summary>
        public RatePlaneServiceModel GetService(int ID, int PlaneID)
        {
            if(PlaneID == 0)
            {
                return ServicesPool.FirstOrDefault(x => x.ID == ID);
            }
            else
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    PlaneService ps = new PlaneServices(connection).Details(ID);

                    return new RatePlaneServiceModel
                    {
                        ID = ps.ID,
                        Amount = ps.Amount,
                        Description = ps.Description,
                        Name = ps.ServiceName,
                        PlaneID = ps.PlaneID,
                        ServiceID = ps.ServiceID,
                        From = ps.FromDate,
                        To = ps.ToDate,
                    };
                }
            }
        }

        /// <summary>
        /// Starts a new list only when the pool is null or not empty; an existing empty list is
        /// kept.
        /// </summary>
        public void ClearServicePool()
        {
            if (ServicesPool == null || ServicesPool.Count != 0)
                ServicesPool = new List<RatePlaneServiceModel>();
        }

        /// <summary>
        /// Replaces the Services list of the cached plan with a fresh database read and returns
        /// that same cached object. The plan must be in RatePlans for the index to be valid.
        /// </summary>
        private RatePlaneModel ReloadService(int id)
        {
            int index = RatePlans.FindIndex(x => x.ID == id);
            var services = new List<RatePlaneServiceModel>();

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                var planeServices = new PlaneServices(connection).Load(id);

                foreach (var service in planeServices)
                {
                    services.Add(new RatePlaneServiceModel
                    {
                        ID = service.ID,
                        PlaneID = service.PlaneID,
                        ServiceID = service.ServiceID,
                        Description = service.Description,
                        Amount = service.Amount,
                        Name = service.ServiceName,
                        From = service.FromDate,
                        To = service.ToDate
                    });
                }

                RatePlans[index].Services = services;
                return RatePlans[index];
            }
        }

        /// <summary>
        /// Stores the attribute text under the "PlanAttribute" key.
        /// </summary>
        private void SaveAttribute(string attr)
        {
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                new Dictionary(connection).Save("PlanAttribute", attr);
            }
        }


        #region Export
        /// <summary>
        /// Only a PDF export changes how GetColumnWidth splits the width.
        /// </summary>
        public ExportTo Format { get; set; }
        public int ColumnsCount => 6;

        /// <summary>
        /// Rows come from SearchPool, so UpdateSearchPool has to run before exporting.
        /// </summary>
        public int RowsCount => SearchPool.Count;

        /// <summary>
        /// The types match GetCellText: ID, services count and usage count are numbers, the rest
        /// are text.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            switch (column)
            {
                case 0: return typeof(int);
                case 1: return typeof(string);
                case 2: return typeof(string);
                case 3: return typeof(int);
                case 4: return typeof(int);
                case 5: return typeof(string);
                default: return typeof(string);
            }
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        /// <summary>
        /// Outside PDF each column is 250 wide. For PDF, 800 is shared among the visible columns
        /// with integer division: the three default visible columns get 266 each.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            if (Format != ExportTo.Pdf)
                return 250;

            return 800 / Columns.Count(x => x.Value == true);
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        /// <summary>
        /// Reads the flag by its position in Columns, so column indexes must follow the order of
        /// the entries in InitColumns.
        /// </summary>
        public bool GetColumnVisible(int column)
        {
            return Columns.ToArray()[column].Value;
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
        /// ToString on the numeric fields cannot return null, so the fallback to "" only matters
        /// for Name, Description and Attribute.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return SearchPool[row].ID.ToString() ?? "";
                case 1: return SearchPool[row].Name ?? "";
                case 2: return SearchPool[row].Description ?? "";
                case 3: return SearchPool[row].ServicesInclude.ToString() ?? "";
                case 4: return SearchPool[row].Subscribers.ToString() ?? "";
                case 5: return SearchPool[row].Attribute ?? "";
                default: return string.Empty;
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// A row of -1 stands for the header row and gets the head style; every data row gets the
        /// regular style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            return row != -1 ? Style.Value.GetRegularStyle() : Style.Value.GetHeadStyle();
        }
        #endregion
    }
}
