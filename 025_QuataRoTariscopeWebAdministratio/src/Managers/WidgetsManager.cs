/*
 * Manages the dashboard widgets installed per owner. It lists what can be added, loads installed
 * widgets with their titles and flags, and handles renaming, reordering, deleting and configuring
 * them. It also maintains the set of allowed widget UIDs. Widget types and defaults come from
 * WidgetFactory's cache. Installed rows, configurations and permissions go through DAL.Widgets, on
 * a connection opened and disposed within each method. Configuration loading picks the widget's
 * configuration type at run time and calls the generic GetConfiguration through reflection.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Managers
{
    public class WidgetsManager : CookieBase<InstalledWidgetModel>
    {
        /// <summary>
        /// Passes the name Widgets to the CookieBase constructor.
        /// </summary>
        public WidgetsManager() : base("Widgets") { }

        public Dictionary<string, string> LoadWidgetsForCreate()
        {
            // Maps UID to display name; ToDictionary throws if two widget types share a UID.
            return WidgetFactory.LoadWidgetsExceptService().ToDictionary(x => x.GetUID(), y => y.Name);
        }

        public Dictionary<string, string> LoadWidgetsForCreateAllowed()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var allowed = DAL.Widgets.Instance(con).LoadAllowedUIDs();
                // Keeps only widgets whose UID is in the allowed set read from the database.
                return WidgetFactory.LoadWidgetsExceptService().Where(item => allowed.Contains(item.GetUID())).ToDictionary(x => x.GetUID(), y => y.Name);
            }
        }

        /// <summary>
        /// Installed rows come from the database for the owner. Titles are resolved and type flags
        /// copied from the matching cached widget, and the version widget is always appended last.
        /// </summary>
        public List<InstalledWidgetModel> GetWidgets(string Owner)
        {
            var widgets = WidgetFactory.LoadWidgets();
            var list = new List<InstalledWidgetModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                list.AddRange(DAL.Widgets.Instance(con).Load(Owner));
            }
            foreach (var item in list)
            {
                // Stored title markers: @ shows no title. A # or blank title shows the widget
                // type's default title, or empty text if the UID matches no widget.
                if (item.Title == "@")
                {
                    item.Title = "";
                }
                else if (item.Title == "#" || string.IsNullOrWhiteSpace(item.Title))
                {
                    {
                        item.Title = widgets.FirstOrDefault(x => x.GetUID() == item.UID)?.Title ?? "";
                    }
                }
            }
            foreach (var item in list)
            {
                var widget = widgets.FirstOrDefault(x => x.GetUID() == item.UID);
                // An installed row whose UID matches no widget type gets all three flags set to
                // false.
                item.HasConfiguration = widget?.HasConfiguration ?? false;
                item.IsAlwaysAutoRefresh = widget?.IsAlwaysAutoRefresh ?? false;
                item.HasUpdateAnimation = widget?.HasUpdateAnimation ?? false;
            }
            list.Add(WidgetFactory.GetVersionWidget());
            return list;
        }

        /// <summary>
        /// Saves the title exactly as given, markers included, then returns the text to display,
        /// resolved the same way as in GetWidgets.
        /// </summary>
        public string Rename(int ID, string NewTitle)
        {
            var widgets = WidgetFactory.LoadWidgets();
            var uid = "";
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var dl = DAL.Widgets.Instance(con);
                uid = dl.GetUID(ID);
                if (string.IsNullOrWhiteSpace(uid))
                {
                    // An ID with no stored UID saves nothing and returns the input unchanged.
                    return NewTitle;
                }
                dl.Rename(ID, NewTitle);
                if (NewTitle == "@")
                {
                    NewTitle = "";
                }
                else if (NewTitle == "#" || string.IsNullOrWhiteSpace(NewTitle))
                {
                    {
                        NewTitle = widgets.FirstOrDefault(x => x.GetUID() == uid)?.Title ?? "";
                    }
                }
            }
            return NewTitle;
        }

        public WidgetBase GetWidget(int ID, string UID)
        {
            var wdjet = WidgetFactory.LoadWidgets().FirstOrDefault(x => x.GetUID() == UID);
            if (wdjet == null)
            {
                return null;
            }
            // A separate instance of the widget type gets the Configuration, so the shared cached
            // instance keeps its default and is not seen by later callers.
            wdjet = (WidgetBase)Activator.CreateInstance(wdjet.GetType());
            if (wdjet.HasConfiguration)
            {
                // The configuration type comes from the cached widget. A failed load yields a
                // default instance; see GetConfiguration.
                wdjet.Configuration = GetConfigurationInvoke(ID, UID) as IConfiguration;
            }
            return wdjet;
        }

        public InstalledWidgetModel GetForAdd(string UID)
        {
            // A new tile is 1x1 at the top-left for all sizes, draggable and removable. It gets a
            // random ID from -1999 to -1000, since the upper bound 2000 passed to Next is
            // exclusive.
            var dimension = new DimensionModel() { Height = 1, Width = 1, Left = 0, Top = 0 };
            return new InstalledWidgetModel()
            {
                UID = UID,
                SizeLG = dimension,
                SizeMD = dimension,
                SizeSM = dimension,
                SizeXS = dimension,
                Draggable = true,
                Removable = true,
                ID = -(new Random()).Next(1000, 2000),
                HasConfiguration = WidgetFactory.LoadWidgets()?.FirstOrDefault(x => x.GetUID() == UID)?.HasConfiguration ?? false
            };
        }

        public void SaveOrder(string JsonData, string Owner)
        {
            // The JSON must be an array of DimensionDataModel items. Each item is saved for the
            // owner over one shared connection.
            var list = JsonConvert.DeserializeObject<List<DimensionDataModel>>(JsonData);
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var dl = DAL.Widgets.Instance(con);
                foreach (var item in list)
                {
                    dl.Save(item, Owner);
                }
            }
        }

        public Type GetTypeOfWidgetConfig(string UID)
        {
            var widget = WidgetFactory.LoadWidgetsExceptService().FirstOrDefault(x => x.GetUID() == UID);
            if (widget != null)
            {
                // Returns the runtime type of the cached widget's default Configuration.
                return widget.Configuration.GetType();
            }
            // Unknown or service UIDs fall back to WidgetsManager, which meets GetConfiguration's
            // class and new() constraints, so the reflective call still runs.
            return typeof(WidgetsManager);
        }

        public object GetConfigurationInvoke(int ID, string UID)
        {
            // GetConfiguration is found by name, so renaming it or adding another public overload
            // breaks this lookup at run time. The method is closed over the configuration type and
            // invoked with ID.
            return GetType().GetMethod("GetConfiguration", BindingFlags.Instance | BindingFlags.Public).MakeGenericMethod(GetTypeOfWidgetConfig(UID)).Invoke(this, new object[] { ID });
        }

        /// <summary>
        /// Starts with a new T, so if loading throws, the exception is logged and a default
        /// configuration is returned instead.
        /// </summary>
        public T GetConfiguration<T>(int ID) where T : class, new()
        {
            var t = new T();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                try
                {
                    t = DAL.Widgets.Instance(con).LoadConfiguration<T>(ID);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
            return t;
        }

        /// <summary>
        /// Stores the JSON text as is and returns the data layer's result.
        /// </summary>
        public bool SaveConfiguration(int ID, string Json)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Widgets.Instance(con).SaveConfiguration(ID, Json);
            }
        }

        public bool DeleteWidget(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Widgets.Instance(con).Delete(ID);
            }
        }

        public List<AccessWidgetModel> GetWidgetsForAccessSetup()
        {
            var result = new List<AccessWidgetModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // Every non-service widget is first listed as not allowed, then marked allowed
                // when its UID is in the stored allowed set.
                result.AddRange(WidgetFactory.LoadWidgetsExceptService().Select(item => new AccessWidgetModel()
                {
                    Allowed = false,
                    Name = item.Name,
                    UID = item.GetUID()
                }));
                var allowed = DAL.Widgets.Instance(con).LoadAllowedUIDs();
                foreach (var item in result)
                {
                    if (allowed.Contains(item.UID))
                    {
                        item.Allowed = true;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// For each user, deletes installed widgets whose UID is not in the allowed set. The set is
        /// read once, before the loop.
        /// </summary>
        public void RemoveForbiddenWidgets(List<string> Users)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var dl = DAL.Widgets.Instance(con);
                var Allowed = dl.LoadAllowedUIDs();
                foreach (var user in Users)
                {
                    foreach (var item in dl.Load(user))
                    {
                        if (Allowed.Contains(item.UID) == false)
                        {
                            dl.Delete(item.ID);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes the UID to the data layer and returns its result; ForbidWidget works the same
        /// way.
        /// </summary>
        public bool AllowWidget(string UID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Widgets.Instance(con).AllowWidget(UID);
            }
        }

        public bool ForbidWidget(string UID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Widgets.Instance(con).ForbidWidget(UID);
            }
        }

        /// <summary>
        /// Marked obsolete with error set, so any call compiled against WidgetsManager fails to
        /// build. InitColumns does nothing.
        /// </summary>
        [Obsolete("Dont use this method.", true)]
        public override void InitColumns()
        {
        }

        /// <summary>
        /// Returns the list unchanged.
        /// </summary>
        [Obsolete("Dont use this method.", true)]
        public override List<InstalledWidgetModel> Sort(List<InstalledWidgetModel> list)
        {
            return list;
        }
    }
}
