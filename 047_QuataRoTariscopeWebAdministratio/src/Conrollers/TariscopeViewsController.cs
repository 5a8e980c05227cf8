/*
 * An MVC controller for saved grid views, which are kept as XML files under a per-user folder
 * inside TariscopeSettings.RootViewsPath. It lists views, sorts them into group subfolders, builds
 * calls and services views from filter forms or raw SQL, and deletes, shares, copies and edits
 * them. Most actions load the signed-in user, check the "admin" role, and pass the email and the
 * JSON permission maps (allowed nodes, devices and departments) to TariscopeViewsManager, which
 * builds the SQL and does the file work. Group and move actions use IsInsideFolder to confirm that
 * computed paths stay under the user's folder, and after moving views they call EditLast so the
 * recent-views history follows the new group. Export sets state on the manager, writes a temporary
 * file and records its path in session, and DownloadExport serves only that recorded file.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.License.Services;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Both filters run before every action here: AccessMenuItems is resolved from the service
    /// container, and LicenseOverflowGlobal is built by TypeFilter with its constructor
    /// dependencies injected.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class TariscopeViewsController : BaseManagementController
    {
        /// <summary>
        /// Used in almost every action to load the current TariscopeUser from the request principal
        /// and to test the "admin" role.
        /// </summary>
        private readonly UserManager<TariscopeUser> userManager;
        /// <summary>
        /// Besides doing the work, the manager carries mutable settings that this controller
        /// assigns before dependent calls: NoFilterString before LoadFilter, and ViewsForExport,
        /// Format and ColumnHeaders before an export Save.
        /// </summary>
        private readonly TariscopeViewsManager tariscopeViewsManager;
        private readonly LicenseService licenseService;
        /// <summary>
        /// Session key that ties Export to DownloadExport; it holds the full path of the last
        /// temporary export file written for this session.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeViewsExportFile";

        public TariscopeViewsController(TariscopeViewsManager tariscopeViewsManager, UserManager<TariscopeUser> userManager, LicenseService licenseService)
        {
            this.tariscopeViewsManager = tariscopeViewsManager;
            this.userManager = userManager;
            this.licenseService = licenseService;
        }

        /// <summary>
        /// Builds the landing page: the gateways the user may see, plus the user's own, standard
        /// and shared views, all placed in ViewBag for the view to render.
        /// </summary>
        [Route("TariscopeViews")]
        [HttpGet]
        public async Task<IActionResult> Index()
        {
            ViewBag.IsProvider = await licenseService.IsProvider();
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            // AllowedDevices is a JSON map of device id to enabled flag; when the stored value is
            // null the empty string is parsed instead, and a null result falls back to an empty
            // dictionary so the steps below always have a map.
            Dictionary<int, bool> allowed_nodes = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>();
            // Keeps only ids flagged true and joins them with commas, e.g. {3:true, 5:false,
            // 7:true} gives "3,7"; an empty map gives "".
            string sqlForDevices = string.Join(",", allowed_nodes.Where(item => item.Value).Select(item => item.Key).ToArray());
            // Admins also pass the email of every registered user, while non-admins pass null; the
            // empty search string means no name filter.
            ViewsCollector collector = tariscopeViewsManager.LoadViews(user.Email, IsAdmin, IsAdmin ? userManager.Users.Select(item => item.Email).ToList() : null, "");

            ViewBag.Gateways = tariscopeViewsManager.GetGateways(sqlForDevices, IsAdmin, allowed_nodes);
            ViewBag.YourViews = collector.GetAllYours() ?? new List<ViewModel>();
            // Standard views are shown only to admins; every other user gets an empty list here.
            ViewBag.StandartViews = IsAdmin ? collector.StandartViews : new();
            ViewBag.SharedViews = collector.SharedViews;
            return View();
        }

        /// <summary>
        /// Re-renders the views table partial for a search text, including the recent-views list,
        /// which GetLast reads with access to the current request and response.
        /// </summary>
        [Route("TariscopeViews/Get")]
        [HttpGet]
        public async Task<IActionResult> GetViews(string search)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            ViewsCollector collector = tariscopeViewsManager.LoadViews(user.Email, IsAdmin, IsAdmin ? userManager.Users.Select(item => item.Email).ToList() : null, search);
            // Any exception from GetLast leaves LastViews empty, so the table still renders
            // without the history section.
            try
            {
                collector.LastViews = tariscopeViewsManager.GetLast(user.Email, Request, Response);
            }
            catch
            {
                collector.LastViews = new();
            }
            return PartialView("ViewsTable", collector);
        }

        /// <summary>
        /// Returns the names of the user's group folders as JSON { r, g }.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/GetGroups")]
        [HttpPost]
        public async Task<IActionResult> GetGroups()
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            List<string> groups = new();
            foreach (string group in TariscopeViewLoader.EnumerateUserGroups(user.Email))
            {
                groups.Add(Path.GetFileName(group));
            }
            return Json(new { r = true, g = groups });
        }

        /// <summary>
        /// Creates a group, which is a subfolder of the user's folder, and returns r = false
        /// without logging when it cannot.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/AddGroup")]
        [HttpPost]
        public async Task<IActionResult> AddGroup(string Group)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            string dir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, Group);
            // A Group that resolves outside the user folder, for example "..\\other", is refused,
            // as is an existing folder; an empty Group resolves to the user folder itself, and
            // IsInsideFolder rejects that as well.
            if (!IsInsideFolder(dir, Path.Combine(TariscopeSettings.RootViewsPath, user.Email)) || Directory.Exists(dir))
            {
                return Json(new { r = false });
            }
            Directory.CreateDirectory(dir);
            LogHelper.WriteStatus(User, this, "Added a new group: " + Group);
            return Json(new { r = true });
        }

        /// <summary>
        /// Removes a group folder. When WithViews is false, its views are first moved to the root
        /// of the user folder, and the recursive delete then removes the now emptier folder.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/DeleteGroup")]
        [HttpPost]
        public async Task<IActionResult> DeleteGroup(string Group, bool WithViews)
        {
            // The client sends the literal text "null" when no group is chosen; mapping it to ""
            // makes the check below reject the request.
            if (Group == "null")
            {
                Group = "";
            }
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");

            string dir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, Group ?? "");
            // An empty Group would point at the whole user folder, so it is refused before
            // Directory.Delete could reach it.
            if (string.IsNullOrWhiteSpace(Group) || !IsInsideFolder(dir, Path.Combine(TariscopeSettings.RootViewsPath, user.Email)) || !Directory.Exists(dir))
            {
                LogHelper.WriteStatus(User, this, "The '" + Group + "' group cannot be removed.");
                return Json(new { r = false });
            }

            // Views are located through LoadViews and not by scanning the folder, so only views
            // the manager recognises in that group are moved; anything else in the folder is
            // deleted with it.
            if (!WithViews)
            {
                ViewsCollector collector = tariscopeViewsManager.LoadViews(user.Email, IsAdmin, null, "");
                if (collector.YourViews.Groups.ContainsKey(Group))
                {
                    foreach (ViewModel item in collector.YourViews.Groups[Group])
                    {
                        // new_item describes the same view after the move, now in the root group;
                        // it serves only as the replacement entry for the history.
                        ViewModel new_item = new()
                        {
                            Name = item.Name,
                            OwnerName = item.OwnerName,
                            OwnerType = item.OwnerType,
                            Group = ""
                        };
                        tariscopeViewsManager.MoveView(item, user.Email, "");
                        // EditLast replaces references to the old location with the new one across
                        // the whole history, whose length comes from GetHistorySize, so
                        // recent-views links keep working.
                        tariscopeViewsManager.EditLast(user.Email, tariscopeViewsManager.GetHistorySize(), item, new_item, Request, Response);
                    }
                }
            }

            Directory.Delete(dir, true);
            LogHelper.WriteStatus(User, this, "The '" + Group + "' group has been removed.");
            return Json(new { r = true });
        }

        /// <summary>
        /// Renames a group by creating the new folder, moving every known view into it, updating
        /// the history, and then deleting the old folder recursively.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/RenameGroup")]
        [HttpPost]
        public async Task<IActionResult> RenameGroup(string OldGroup, string NewGroup)
        {
            // The literal "null" for either name stands for no group; renaming to or from the root
            // is refused.
            if (OldGroup == "null" || NewGroup == "null")
            {
                LogHelper.WriteStatus(User, this, "The '" + OldGroup + "' group cannot be renamed.");
                return Json(new { r = false });
            }

            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");

            string odir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, OldGroup);
            string ndir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, NewGroup);
            string udir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email);
            // Both paths must stay under the user folder, the old group must exist, and the new
            // one must not, so two groups can never be merged by a rename.
            if (!IsInsideFolder(odir, udir) || !IsInsideFolder(ndir, udir) || !Directory.Exists(odir) || Directory.Exists(ndir))
            {
                LogHelper.WriteStatus(User, this, "The '" + OldGroup + "' group cannot be renamed.");
                return Json(new { r = false });
            }

            // The target folder is created before any view is moved into it; if the old group
            // holds no views, this folder creation plus the delete below is the whole rename.
            Directory.CreateDirectory(ndir);
            ViewsCollector collector = tariscopeViewsManager.LoadViews(user.Email, IsAdmin, null, "");
            if (collector.YourViews.Groups.ContainsKey(OldGroup))
            {
                foreach (ViewModel item in collector.YourViews.Groups[OldGroup])
                {
                    ViewModel new_item = new()
                    {
                        Name = item.Name,
                        OwnerName = item.OwnerName,
                        OwnerType = item.OwnerType,
                        Group = NewGroup
                    };
                    tariscopeViewsManager.MoveView(item, user.Email, NewGroup);
                    tariscopeViewsManager.EditLast(user.Email, tariscopeViewsManager.GetHistorySize(), item, new_item, Request, Response);
                }
            }
            // The old folder is removed only after all moves, together with any files the manager
            // did not treat as views.
            Directory.Delete(odir, true);
            LogHelper.WriteStatus(User, this, "The '" + OldGroup + "' group was renamed to '" + NewGroup + "'.");
            return Json(new { r = true });
        }

        /// <summary>
        /// Moves one view between groups. The client sends "-" for the root group, and the history
        /// is updated after the file move.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/MoveView")]
        [HttpPost]
        public async Task<IActionResult> MoveToGroup(string ViewName, string OwnerName, ViewOwnerModel OwnerType, string Group, ViewTypeModel ViewType, string NewGroup)
        {
            if (NewGroup == "-")
            {
                NewGroup = "";
            }
            TariscopeUser user = await userManager.GetUserAsync(User);
            string udir = Path.Combine(TariscopeSettings.RootViewsPath, user.Email);
            // Both the current and the target location of the view file, built from the group and
            // ViewName, must resolve inside the user folder; otherwise nothing is moved.
            if (!IsInsideFolder(Path.Combine(udir, Group ?? "", ViewName), udir) || !IsInsideFolder(Path.Combine(udir, NewGroup ?? "", ViewName), udir))
            {
                return Json(new { r = false });
            }

            // old_item and new_item are identical apart from Group; MoveView uses the old one to
            // find the file, and EditLast uses the pair to rewrite history entries.
            ViewModel old_item = new()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = Group ?? "",
                ViewType = ViewType,
            };
            ViewModel new_item = new()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = NewGroup ?? "",
                ViewType = ViewType
            };

            tariscopeViewsManager.MoveView(old_item, user.Email, NewGroup ?? "");
            tariscopeViewsManager.EditLast(user.Email, tariscopeViewsManager.GetHistorySize(), old_item, new_item, Request, Response);
            LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view was moved from '" + Group + "' to '" + NewGroup + "'");

            return Json(new { r = true });
        }

        #region Add_View

        #region Calls

        /// <summary>
        /// Shows the form for a new calls view, with categories and saved filters in ViewBag.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/NewCallsFilter")]
        [HttpGet]
        public IActionResult AddCallsView()
        {
            ViewBag.Categories = tariscopeViewsManager.GetCategories();
            // The localized "no filter" text is assigned to the manager before LoadFilter runs on
            // the same instance; false is the flag this form page passes, while the JSON endpoints
            // pass true.
            tariscopeViewsManager.NoFilterString = Resource.JobNoFilter;
            ViewBag.Filters = tariscopeViewsManager.LoadFilter(ViewTypeModel.Calls, false);
            // The new form starts with both period bounds enabled.
            return View("AddCallsView", new EditCallsViewModel() { PeriodFromEnable = true, PeriodToEnable = true });
        }

        /// <summary>
        /// Builds a calls view from the posted form, saves it as XML in the root of the user
        /// folder, and redirects to open it.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/NewCallsFilter")]
        [HttpPost]
        public async Task<IActionResult> AddCallsView(EditCallsViewModel model)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            // For non-admins each permission map becomes a list of the ids flagged true; admins
            // get null for all three lists, which BuildSQLForCalls receives together with the
            // IsAdmin flag.
            List<int> allowed_nodes = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            List<int> allowed_devices = !IsAdmin ? (JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>()).Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            List<int> allowed_departments = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            // Allowed departments are widened with their child departments. Children are gathered
            // in a separate list and appended after the loop, because adding to
            // allowed_departments while iterating it would throw; e.g. [4] whose children are [9,
            // 10] becomes [4, 9, 10].
            if (!IsAdmin && allowed_departments.Count > 0)
            {
                List<int> children = new();
                foreach (int department in allowed_departments)
                {
                    children.AddRange(AccountsSummaryManager.GetDepartmentChildren(department));
                }
                allowed_departments.AddRange(children);
            }

            // The SQL for the form and the user's permission lists is stored in the view together
            // with the posted RowLimit.
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, tariscopeViewsManager.BuildSQLForCalls(model, IsAdmin, allowed_nodes, allowed_devices, allowed_departments), model.RowLimit);
            view.Owner = user.Email;

            // Illegal symbols are removed from the name before it becomes part of a file path.
            model.Name = tariscopeViewsManager.RemoveIllegalSymbols(model.Name);
            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, model.Name) + ".xml";

            // When a file of that name already exists, IndexedFilename picks another path.
            // view.Name is then taken from the final file name, so the stored name always matches
            // the file on disk.
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, model.Name), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);

            #region Visible

            // Fields is a comma-separated list of FullName values to show. Each field is visible
            // only if it is listed, and fields are ordered by their position in the list; unlisted
            // fields get IndexOf -1 and sort first, and because OrderBy is stable they keep their
            // original order among themselves. E.g. fields [A, B, C] with "B,A" give C (hidden),
            // B, A.
            if (!string.IsNullOrWhiteSpace(model.Fields))
            {
                List<string> selected = model.Fields.Split(',', StringSplitOptions.RemoveEmptyEntries).ToList();
                view.Fields.ForEach(x => x.SetVisible(selected.Contains(x.FullName)));
                view.Fields = view.Fields.OrderBy(x => selected.IndexOf(x.FullName)).ToList();
            }

            #endregion

            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for calls - '" + view.Name + "'");
            // Opens the new view as one of the user's own views in the root group.
            return RedirectToAction("OpenView", "TariscopeViewData", new { name = view.Name, type = ViewTypeModel.Calls, owner = ViewOwnerModel.Your, ownername = user.Email, group = "" });
        }

        #endregion

        #region Services

        /// <summary>
        /// Shows the form for a new services view, with saved filters and the services list in
        /// ViewBag.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/NewServicesFilter")]
        [HttpGet]
        public IActionResult AddServicesView()
        {
            tariscopeViewsManager.NoFilterString = Resource.JobNoFilter;
            ViewBag.Filters = tariscopeViewsManager.LoadFilter(ViewTypeModel.Services, false);
            ViewBag.Services = tariscopeViewsManager.GetServices();
            return View("AddServicesView", new EditServicesViewModel() { PeriodFromEnable = true, PeriodToEnable = true });
        }

        /// <summary>
        /// Builds a services view from the posted form, saves it in the user folder, and redirects
        /// to open it.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/NewServicesFilter")]
        [HttpPost]
        public async Task<IActionResult> AddServicesView(EditServicesViewModel model)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");

            // The abonent list stays empty when a single abonent was chosen (AbonentHidden set).
            // Otherwise it holds either the user's allowed departments (empty for admins) or, when
            // DevicesHidden is set, that one id, and in both cases it is then widened with child
            // departments.
            List<int> allowed_abonents = new();
            if (model.AbonentHidden == null)
            {
                if (model.DevicesHidden == null)
                {
                    allowed_abonents = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : new();
                }
                else
                {
                    // Convert.ToInt16 throws for a value that is not numeric or lies outside
                    // -32768..32767, which fails the whole request.
                    allowed_abonents.Add(Convert.ToInt16(model.DevicesHidden));
                }

                if (allowed_abonents.Count > 0)
                {
                    // Children are collected separately and appended after the loop so the list is
                    // not modified while it is being enumerated.
                    List<int> children = new();
                    foreach (int department in allowed_abonents)
                    {
                        children.AddRange(AccountsSummaryManager.GetDepartmentChildren(department));
                    }
                    allowed_abonents.AddRange(children);
                }
            }

            // Unlike the calls version, only the abonent list reaches the SQL builder; IsAdmin
            // affects only how that list was filled.
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Services, tariscopeViewsManager.BuildSQLForServices(model, allowed_abonents), model.RowLimit);
            view.Owner = user.Email;

            model.Name = tariscopeViewsManager.RemoveIllegalSymbols(model.Name);
            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, model.Name) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, model.Name), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);

            #region Visible

            if (!string.IsNullOrWhiteSpace(model.Fields))
            {
                List<string> selected = model.Fields.Split(',', StringSplitOptions.RemoveEmptyEntries).ToList();
                view.Fields.ForEach(x => x.SetVisible(selected.Contains(x.FullName)));
                view.Fields = view.Fields.OrderBy(x => selected.IndexOf(x.FullName)).ToList();
            }

            #endregion

            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for services - '" + view.Name + "'");
            return RedirectToAction("OpenView", "TariscopeViewData", new { name = view.Name, type = ViewTypeModel.Services, owner = ViewOwnerModel.Your, ownername = user.Email, group = "" });
        }

        #endregion

        #region Editor

        /// <summary>
        /// Admin-only: saves a calls view whose filter is the raw SQL text sent by the client, then
        /// opens it.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/NewCallsFilterSQL")]
        [HttpGet]
        public async Task<IActionResult> SaveOnlySQLCallsView(string ViewName, int RowLimit, string SQL)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            // A missing SQL parameter is stored as an empty filter string.
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, SQL ?? "", RowLimit);
            view.Owner = user.Email;
            // An empty name falls back to the localized default view name, and then gets the same
            // indexed-filename treatment as the form-built views.
            if (string.IsNullOrWhiteSpace(ViewName)) { ViewName = Resource.View; }

            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for calls - '" + view.Name + "'");

            return RedirectToAction("OpenView", "TariscopeViewData", new { name = view.Name, type = ViewTypeModel.Calls, owner = ViewOwnerModel.Your, ownername = user.Email, group = "" });
        }

        /// <summary>
        /// Admin-only: saves a calls view covering every call from or to one abonent over the
        /// Month3 period for the given year and month, and returns the name in JSON.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/SaveCallsView")]
        [HttpPost]
        public async Task<IActionResult> SaveCallsView(string Name, int ID, int Year, int Month)
        {
            Name = tariscopeViewsManager.RemoveIllegalSymbols(Name);
            // The view name is the localized calls word, the cleaned Name, then Year.Month
            // followed by an underscore; month 7 appears as "7", without a leading zero.
            string ViewName = $"{Resource.Calls}_{Name}_{Year}.{Month}_";
            // The abonent ID is matched on either side of the call, and ToSql_Calls supplies the
            // date condition for the Month3 period with no extra bounds.
            string sql = $"(FromAbonentID={ID} OR ToAbonentID={ID}) AND {CallsViewPeriod.Month3.ToSql_Calls(Year, Month, null, null)}";

            TariscopeUser user = await userManager.GetUserAsync(User);
            // Views created by these editor shortcuts always use a row limit of 1000.
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, sql, 1000);
            view.Owner = user.Email;
            if (string.IsNullOrWhiteSpace(ViewName)) { ViewName = Resource.View; }

            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for calls - '" + ViewName + "'");

            return Json(new { r = true, viewname = ViewName });
        }

        /// <summary>
        /// Admin-only: saves a view that shows one call by ID, e.g. ID 42 gives the name "Call -
        /// 42" and the SQL "ID = 42".
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/SaveCallView")]
        [HttpPost]
        public async Task<IActionResult> SaveCallView(int ID)
        {
            string Name = $"Call - {ID}";
            Name = tariscopeViewsManager.RemoveIllegalSymbols(Name);
            string sql = $"ID = {ID}";

            TariscopeUser user = await userManager.GetUserAsync(User);
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, sql, 1000);
            view.Owner = user.Email;
            if (string.IsNullOrWhiteSpace(Name)) { Name = Resource.View; }

            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, Name) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, Name), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for calls - '" + Name + "'");

            return Json(new { r = true, viewname = Name });
        }

        /// <summary>
        /// Admin-only: saves a view of the calls of one PBX with ID above the given one, e.g. pbx 2
        /// and id 500 give "PbxId=2 AND ID&gt;500".
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/SaveTransferedCallsView/{pbx}/{id}")]
        [HttpPost]
        public async Task<IActionResult> SaveTransferedCallsView(int pbx, long id)
        {
            // The name carries a timestamp to the second, so two saves within the same second
            // share a base name and rely on IndexedFilename to stay apart.
            string ViewName = Resource.Calls + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
            string sql = $"PbxId={pbx} AND ID>{id}";

            TariscopeUser user = await userManager.GetUserAsync(User);
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, sql, 1000);
            view.Owner = user.Email;
            if (string.IsNullOrWhiteSpace(ViewName)) { ViewName = Resource.View; }

            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for calls - '" + ViewName + "'");

            return Json(new { r = true, viewname = ViewName });
        }

        /// <summary>
        /// Admin-only services counterpart of SaveOnlySQLCallsView; it renders ViewIndex directly
        /// for the new view instead of redirecting.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/NewServicesFilterSQL")]
        [HttpGet]
        public async Task<IActionResult> SaveOnlySQLServicesView(string ViewName, int RowLimit, string SQL)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            FilterGridView view = TariscopeViewCreator.CreateView(ViewTypeModel.Services, SQL ?? "", RowLimit);
            view.Owner = user.Email;
            if (string.IsNullOrWhiteSpace(ViewName)) { ViewName = Resource.View; }

            string path = Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName) + ".xml";
            if (System.IO.File.Exists(path))
            {
                path = tariscopeViewsManager.IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, user.Email, ViewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(path);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), path);
            LogHelper.WriteStatus(User, this, "It was added a new view for services - '" + view.Name + "'");

            return View("ViewIndex", new ViewModel() { Name = view.Name, OwnerName = user.Email, ViewType = ViewTypeModel.Services, OwnerType = ViewOwnerModel.Your });
        }

        #endregion

        #endregion

        #region For_Any_View

        /// <summary>
        /// The AccessView filter runs first. After that, views with the reserved owner type are
        /// refused with 403 and all others are passed to the manager for deletion.
        /// </summary>
        [ServiceFilter(typeof(AccessView))]
        [Route("TariscopeViews/Delete")]
        [HttpPost]
        public IActionResult DeleteView(string ViewName, string OwnerName, ViewOwnerModel OwnerType, ViewTypeModel ViewType, string Group)
        {
            if (OwnerType == ViewOwnerModel.QuataRo)
            {
                return StatusCode(403);
            }
            bool r = tariscopeViewsManager.DeleteView(new ViewModel()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = Group,
                ViewType = ViewType
            });
            // The outcome is logged either way, and the boolean is returned to the client as r.
            if (r)
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view was removed.");
            }
            else
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view cannot be removed.");
            }
            return Json(new { r });
        }

        /// <summary>
        /// Views with the reserved owner type, and views that are already shared, are refused with
        /// 403; any other view is moved into the shared storage.
        /// </summary>
        [ServiceFilter(typeof(AccessView))]
        [Route("TariscopeViews/Share")]
        [HttpPost]
        public IActionResult ShareView(string ViewName, string OwnerName, ViewOwnerModel OwnerType, ViewTypeModel ViewType, string Group)
        {
            if (OwnerType == ViewOwnerModel.QuataRo || OwnerType == ViewOwnerModel.Share)
            {
                return StatusCode(403);
            }
            bool r = tariscopeViewsManager.ShareView(new ViewModel()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = Group,
                ViewType = ViewType
            });
            if (r)
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view was moved to the Share group.");
            }
            else
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view cannot be moved to the Share group.");
            }
            return Json(new { r });
        }

        /// <summary>
        /// Only shared views can be copied; the copy goes into the current user's storage under
        /// NewName.
        /// </summary>
        [ServiceFilter(typeof(AccessView))]
        [Route("TariscopeViews/Copy")]
        [HttpPost]
        public async Task<IActionResult> CopyView(string ViewName, string NewName, string OwnerName, ViewTypeModel ViewType, ViewOwnerModel OwnerType)
        {
            if (OwnerType != ViewOwnerModel.Share)
            {
                return StatusCode(403);
            }
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool r = tariscopeViewsManager.CopyView(new ViewModel()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                ViewType = ViewType
            }, user.Email, NewName);
            if (r)
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view was copied to the user storage.");
            }
            else
            {
                LogHelper.WriteStatus(User, this, "The '" + ViewName + "' view cannot be copied to the user storage.");
            }
            return Json(new { r });
        }

        /// <summary>
        /// Opens a view in the generic editor; views with the reserved owner type are refused.
        /// </summary>
        [ServiceFilter(typeof(AccessView))]
        [Route("TariscopeViews/Edit")]
        [HttpGet]
        public IActionResult EditView(string ViewName, string OwnerName, ViewOwnerModel OwnerType, string Group)
        {
            if (OwnerType == ViewOwnerModel.QuataRo)
            {
                return StatusCode(403);
            }
            return View("EditAnyView", tariscopeViewsManager.OpenForEdit(new ViewModel()
            {
                Name = ViewName,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = Group
            }));
        }

        /// <summary>
        /// Saves an edited view. The string comparison on Owner matches the enum check in the GET
        /// action.
        /// </summary>
        [ServiceFilter(typeof(AccessView))]
        [Route("TariscopeViews/Edit")]
        [HttpPost]
        public IActionResult EditView(EditAnyViewModel model)
        {
            if (model.Owner == "QuataRo")
            {
                return StatusCode(403);
            }
            // SaveEdited returns the saved view's descriptor, and its type, owner and group drive
            // the redirect; model.Name is used because the view may have been renamed.
            ViewModel view = tariscopeViewsManager.SaveEdited(model, null);
            LogHelper.WriteStatus(User, this, "The '" + model.OldName + "' view was edited.");
            return RedirectToAction("OpenView", "TariscopeViewData", new { name = model.Name, type = view.ViewType, owner = view.OwnerType, ownername = view.OwnerName, group = view.Group });
        }

        #endregion

        #region For_Creation_New_View

        #region Calls

        /// <summary>
        /// Returns the SQL that the calls form would produce for preview, applying the same
        /// permission lists as the calls AddCallsView POST, without saving anything.
        /// </summary>
        [Route("TariscopeViews/GETSQL")]
        [HttpPost]
        public async Task<IActionResult> GetSQL([FromForm] EditCallsViewModel model)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            List<int> allowed_nodes = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            List<int> allowed_devices = !IsAdmin ? (JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>()).Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            List<int> allowed_departments = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : null;
            if (!IsAdmin && allowed_departments.Count > 0)
            {
                List<int> children = new();
                foreach (int department in allowed_departments)
                {
                    children.AddRange(AccountsSummaryManager.GetDepartmentChildren(department));
                }
                allowed_departments.AddRange(children);
            }
            return Json(new { r = true, sql = tariscopeViewsManager.BuildSQLForCalls(model, IsAdmin, allowed_nodes, allowed_devices, allowed_departments) });
        }

        /// <summary>
        /// Returns the SQL that the services form would produce for preview, with the same abonent
        /// selection rules as the services AddServicesView POST.
        /// </summary>
        [Route("TariscopeViews/GETSQL2")]
        [HttpPost]
        public async Task<IActionResult> GetSQL2([FromForm] EditServicesViewModel model)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");

            List<int> allowed_abonents = new();
            if (model.AbonentHidden == null)
            {
                if (model.DevicesHidden == null)
                {
                    allowed_abonents = !IsAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "").Where(item_n => item_n.Value).Select(item_n => item_n.Key).ToList() : new();
                }
                else
                {
                    allowed_abonents.Add(Convert.ToInt16(model.DevicesHidden));
                }

                if (allowed_abonents.Count > 0)
                {
                    List<int> children = new();
                    foreach (int department in allowed_abonents)
                    {
                        children.AddRange(AccountsSummaryManager.GetDepartmentChildren(department));
                    }
                    allowed_abonents.AddRange(children);
                }
            }

            return Json(new { r = true, sql = tariscopeViewsManager.BuildSQLForServices(model, allowed_abonents) });
        }

        /// <summary>
        /// Renders the SQL editor partial, pre-filled with the given text or empty.
        /// </summary>
        [Route("TariscopeViews/GetSQLEditor")]
        [HttpGet]
        public IActionResult GetSQLEditor(string sql = "")
        {
            return PartialView("SQLEditor", sql);
        }

        /// <summary>
        /// Department picker table for the chosen devices. The raw permission map is passed along
        /// with IsAdmin so the manager can limit the rows.
        /// </summary>
        [Route("TariscopeViews/GetDepartments")]
        [HttpGet]
        public async Task<IActionResult> GetDepartmentsTable(string devices)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed_departments = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            return PartialView("DepartmentsTable", tariscopeViewsManager.GetDepartments(devices, IsAdmin, allowed_departments));
        }

        /// <summary>
        /// Abonent picker table, limited by the same department permission map as the department
        /// table.
        /// </summary>
        [Route("TariscopeViews/GetAbonents")]
        [HttpGet]
        public async Task<IActionResult> GetAbonentsTable(string devices)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed_departments = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            return PartialView("AbonentsTable", tariscopeViewsManager.GetAbonents(devices, IsAdmin, allowed_departments));
        }

        /// <summary>
        /// Numbers and IP table, also filtered by the department permission map.
        /// </summary>
        [Route("TariscopeViews/GetNumbersIP")]
        [HttpGet]
        public async Task<IActionResult> GetNumbersIPTable(string devices)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed_departments = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            return PartialView("NumberIPTable", tariscopeViewsManager.GetNumbersAndIP(devices, IsAdmin, allowed_departments));
        }

        /// <summary>
        /// Device picker table; this one and the gateway table use the device permission map
        /// instead of departments.
        /// </summary>
        [Route("TariscopeViews/GetDevices")]
        [HttpGet]
        public async Task<IActionResult> GetDevicesTable(string devices)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed_devices = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "");
            return PartialView("DevicesTable", tariscopeViewsManager.GetDevices(devices, IsAdmin, allowed_devices));
        }

        /// <summary>
        /// Gateway picker table, built from the same manager call that Index uses for
        /// ViewBag.Gateways.
        /// </summary>
        [Route("TariscopeViews/GetGateways")]
        [HttpGet]
        public async Task<IActionResult> GetGatewaysTable(string devices)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed_devices = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "");
            return PartialView("GetGatewaysTable", tariscopeViewsManager.GetGateways(devices, IsAdmin, allowed_devices));
        }

        /// <summary>
        /// Lists the saved filters of a view type as name and path pairs only.
        /// </summary>
        [Route("TariscopeViews/GetFilters")]
        [HttpPost]
        public IActionResult GetFilters(ViewTypeModel type)
        {
            return Json(new { r = true, filters = tariscopeViewsManager.LoadFilter(type, true).Select(item => new { name = item.Name, path = item.Path }) });
        }

        /// <summary>
        /// Returns the SQL stored in the named saved filter of the given type.
        /// </summary>
        [Route("TariscopeViews/GETSQLForFilter")]
        [HttpPost]
        public IActionResult GETSQLForFilter(ViewTypeModel type, string name)
        {
            return Json(new { r = true, sql = tariscopeViewsManager.LoadSQLFilter(name, type) });
        }

        /// <summary>
        /// Admin-only: overwrites a saved filter's SQL, recording the editor's email with it.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/EditSQLFilter")]
        [HttpPost]
        public async Task<IActionResult> EditSQLFilter(ViewTypeModel type, string Name, [FromForm] string SQL)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            tariscopeViewsManager.SaveSQLFilter(type, Name, SQL, user.Email);
            LogHelper.WriteStatus(User, this, $"Filter '{Name}' was edited.");
            return Json(new { r = true });
        }

        /// <summary>
        /// Admin-only: supplies the nodes, abonents and calls filters for the duplicate search
        /// dialog; each id-to-name map first gets key 0 with the localized no-filter text added
        /// through AppendItem.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("AccountSummary/GetNodesAndFilters")]
        [HttpPost]
        public IActionResult GetNodesAndFilters()
        {
            Dictionary<int, string> nodes = tariscopeViewsManager.GetNodes();
            nodes.AppendItem(0, Resource.JobNoFilter);

            Dictionary<int, string> devices = tariscopeViewsManager.GetAbonents();
            devices.AppendItem(0, Resource.JobNoFilter);
            return Json(new { r = true, devices, nodes, filters = tariscopeViewsManager.LoadFilter(ViewTypeModel.Calls, true).Select(item => new { name = item.Name, path = item.Path }) });
        }

        /// <summary>
        /// Admin-only: builds the duplicate-search SQL from the period, node, abonent, filter
        /// source and either a selected view or a filter, then counts the matches. The SQL is
        /// returned to the client, which posts it back to DeleteDublicates to remove those rows.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("AccountSummary/FindDublicates/{YearNumber:int}/{MonthNumber:int}/{NodeID:int}/{AbonentID:int}/{FilterSource:int}")]
        [HttpPost]
        public IActionResult FindDublicates(int YearNumber, int MonthNumber, int NodeID, int AbonentID, int FilterSource, bool EnableMonth, bool SelectedView, string Filter, string ViewName, string OwnerName, ViewOwnerModel OwnerType, string Group)
        {
            string sql = tariscopeViewsManager.BuildSQLForFindDublicates(EnableMonth, YearNumber, MonthNumber, NodeID, AbonentID, FilterSource, new ViewModel() { Name = ViewName, OwnerName = OwnerName, OwnerType = OwnerType, Group = Group }, Filter);
            long r = tariscopeViewsManager.FindDublicates(sql);
            LogHelper.WriteStatus(User, this, $"Search of dublicates. {r} dublicates were found.");
            // found is true only for a positive count, and the message is chosen to match: with 3
            // matches the FoundDuplicates format is filled with 3.
            return Json(new { r = true, sql, count = r, found = r > 0, message = r > 0 ? string.Format(Resource.FoundDuplicates, r) : Resource.NotFoundDuplicates });
        }

        /// <summary>
        /// Admin-only: removes the duplicates selected by the SQL that FindDublicates returned
        /// earlier, and reports how many were removed.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("AccountSummary/DeleteDublicates/")]
        [HttpPost]
        public IActionResult DeleteDublicates(string sql)
        {
            long r = tariscopeViewsManager.DeleteDublicates(sql);
            LogHelper.WriteStatus(User, this, $"Removing duplicates. {r} dublicates were removed.");
            return Json(new { r = true, deleted_count = r, message = string.Format(Resource.RemovedDuplicates, r) });
        }


        #endregion

        #endregion

        #region Export

        /// <summary>
        /// Writes a list of all views visible to the user to a temporary file in the requested
        /// format. The steps must run in order: load the views into the manager, localize the
        /// column headers, subscribe to the result event, then Save.
        /// </summary>
        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                TariscopeUser user = await userManager.GetUserAsync(User);
                bool IsAdmin = await userManager.IsInRoleAsync(user, "admin");
                // Same view selection as Index, with a null search; ToViewsForExport flattens it
                // into the rows the exporter reads from the manager.
                tariscopeViewsManager.ViewsForExport = tariscopeViewsManager.LoadViews(user.Email, IsAdmin, IsAdmin ? userManager.Users.Select(item => item.Email).ToList() : null, null).ToViewsForExport();

                LocalizationForExport();

                TariscopeExportFileManager manager = new();
                // The handler has to be attached before Save, because ExportSuccess is set only
                // when the exporter raises ExportResult.
                manager.ExportResult += ManagerExportResult;

                // The temporary name depends on the type; for "csv", ".txt" is appended, e.g. a
                // name ending in ".csv" becomes "...csv.txt".
                string ExportFilePath = QuataRo.Tariscope.WebAdministration.Managers.Managers.TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        tariscopeViewsManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        tariscopeViewsManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        tariscopeViewsManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Any type other than html, csv or pdf, including null, is exported as Excel.
                    default:
                        tariscopeViewsManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(tariscopeViewsManager.Format, tariscopeViewsManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, "An export of view to " + type + ".");
                // The path is remembered in session so DownloadExport can accept only this exact
                // file later.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                // ok stays false if ExportResult was never raised, because ExportSuccess starts
                // false on each controller instance.
                return Json(new { ok = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception ex)
            {
                // On any failure, the message is logged and returned as JSON with ok = false, and
                // no session entry is written.
                Logger.Info<string>("An error occurred while exporting the view: {0}", ex.Message.ToString());
                return Json(new { ok = false, message = ex.Message, trace = ex.StackTrace });
            }
        }

        /// <summary>
        /// Sends the export file back once and deletes it. It returns null when the file does not
        /// match the session value, lies outside the temp export folder, or cannot be read.
        /// </summary>
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                byte[] result;
                try
                {
                    // The allowed folder is the directory of a fresh temp name for the same type,
                    // so the file must sit in that same temp directory.
                    string exportFolder = Path.GetDirectoryName(QuataRo.Tariscope.WebAdministration.Managers.Managers.TempPathManager.GetTempFileName(type));
                    if (!IsInsideFolder(file, exportFolder))
                    {
                        Logger.Info("The temporary file for export does not exist.");
                        return null;
                    }
                    // The bytes are read before the file is deleted, so a second request for the
                    // same path fails to read, is caught, and returns null.
                    result = System.IO.File.ReadAllBytes(file);
                    if (System.IO.File.Exists(file))
                    {
                        System.IO.File.Delete(file);
                    }

                    // The download name uses the current date and time parts without zero padding,
                    // plus the requested type as extension, even when the file on disk ended in
                    // ".txt".
                    return File(result, "application/octet-stream", string.Format("Export_views_{0}{1}{2}{3}{4}{5}.{6}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
                }
                catch (Exception ex)
                {
                    Logger.Info<string>("En error of reading the temporary file for export: {0}", ex.Message.ToString());
                    result = null;
                }
            }
            else
            {
                Logger.Info("The temporary file for export does not exist.");
                return null;
            }
            return null;
        }

        /// <summary>
        /// Tells whether path resolves to something strictly inside folder, using case-insensitive
        /// comparison. A trailing separator is added to the base, so for folder "/v/u" the path
        /// "/v/u/a" passes, while "/v/u2/a", "/v/u/../w" and "/v/u" itself fail. An empty folder
        /// means the current directory.
        /// </summary>
        [NonAction]
        private static bool IsInsideFolder(string path, string folder)
        {
            string baseFull = Path.GetFullPath(string.IsNullOrEmpty(folder) ? Directory.GetCurrentDirectory() : folder)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(path);
            return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Records the exporter's reported success so Export can return it right after Save
        /// completes.
        /// </summary>
        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        /// <summary>
        /// Replaces the first four column headers with localized titles for name, type, owner and
        /// last modification date; this must run before Save so the exported file uses them.
        /// </summary>
        [NonAction]
        private void LocalizationForExport()
        {
            tariscopeViewsManager.ColumnHeaders[0] = Resource.ViewName;
            tariscopeViewsManager.ColumnHeaders[1] = Resource.ViewTypetitle;
            tariscopeViewsManager.ColumnHeaders[2] = Resource.ViewOwner;
            tariscopeViewsManager.ColumnHeaders[3] = Resource.ViewLastMidificationDate;
        }

        #endregion

        /// <summary>
        /// Per-instance flag written by ManagerExportResult during an export and read once in the
        /// Export response.
        /// </summary>
        private bool ExportSuccess = false;
    }
}
