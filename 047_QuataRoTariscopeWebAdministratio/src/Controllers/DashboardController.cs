/*
 * Serves the dashboard page and the AJAX endpoints behind it, passing nearly all work to
 * WidgetsManager. Display preferences (auto-sort, dragging, auto-refresh, refresh interval, left
 * menu) are kept as browser cookies through WidgetsManager.ReadCookie and WriteCookie. Widget
 * placement, order and deletion are keyed by User.Identity.Name. Widget content and widget
 * settings are rendered by finding a partial view named after the runtime class of the object the
 * manager returns, with an Error view when no such view exists. Admin-only actions choose which
 * widgets non-admins may add and strip forbidden widgets from dashboard owners' boards.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Managers;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Every action needs the "adminanddashboard" policy; WidgetAccess and RemoveForbidden also
    /// require the admin role.
    /// </summary>
    [Authorize(Policy = "adminanddashboard")]
    public class DashboardController : BaseManagementController
    {
        /// <summary>
        /// Cookie names shared by the readers and by SaveBoardSettings; renaming one makes the
        /// pages stop seeing the values already stored under the old name.
        /// </summary>
        private const string AUTOSORT_KEY = "autosort_widgets";
        private const string DRAG_KEY = "dragable_widgets";
        private const string REFRESH_WIDGETS_KEY = "refresh_widgets";
        private const string REFRESH_WIDGETS_INTERVAL_KEY = "refresh_widgets_widgets";
        private const string CLOSE_LEFT_MENU_KEY = "close_left_side_menu";

        private readonly UserManager<TariscopeUser> userManager;
        private readonly WidgetsManager widgetsManager;
        private readonly LicenseService licenseService;
        private readonly ObserverServerManager observerServerManager;
        private readonly MainServer mainServerStorage;
        private readonly ICompositeViewEngine compositeViewEngine;

        public DashboardController(
            WidgetsManager widgetsManager,
            UserManager<TariscopeUser> userManager,
            LicenseService licenseService,
            ObserverServerManager observerServerManager,
            MainServer mainServerStorage,
            ICompositeViewEngine compositeViewEngine)
        {
            this.widgetsManager = widgetsManager;
            this.userManager = userManager;
            this.licenseService = licenseService;
            this.observerServerManager = observerServerManager;
            this.mainServerStorage = mainServerStorage;
            this.compositeViewEngine = compositeViewEngine;
        }

        [Route("Screen")]
        [Route("Dashboard/Screen")]
        public IActionResult Index()
        {
            ViewBag.Layout = "_Layout";

            // The fourth argument is the fallback string handed to the manager. Values reach the
            // view as strings such as "true" or "180", not as bools or ints.
            ViewBag.AutoSort = widgetsManager.ReadCookie(Request, Response, AUTOSORT_KEY, "true");
            ViewBag.Draggable = widgetsManager.ReadCookie(Request, Response, DRAG_KEY, "true");
            ViewBag.CloseLeftSide = widgetsManager.ReadCookie(Request, Response, CLOSE_LEFT_MENU_KEY, "false");
            ViewBag.Refresh = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_KEY, "false");
            ViewBag.RefreshInterval = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_INTERVAL_KEY, "180");

            // Admins are offered every creatable widget. Other users are offered only the allowed
            // list, which WidgetAccess maintains.
            ViewBag.IsAdmin = User.IsInRole("admin");
            ViewBag.Widgets = ViewBag.IsAdmin ? widgetsManager.LoadWidgetsForCreate() : widgetsManager.LoadWidgetsForCreateAllowed();
            ViewBag.WidgetsToAccess = widgetsManager.GetWidgetsForAccessSetup();

            return View("Index");
        }

        [Route("Fullscreen")]
        [Route("Dashboard/Fullscreen")]
        public IActionResult Fullscreen()
        {
            // Reuses the Index view with another layout but sets only the refresh values, so
            // AutoSort, IsAdmin, Widgets and the other ViewBag entries stay unset here.
            ViewBag.Layout = "_LayoutFullScreen";
            ViewBag.Refresh = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_KEY, "false");
            ViewBag.RefreshInterval = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_INTERVAL_KEY, "180");
            return View("Index");
        }

        [Authorize(Roles = "admin")]
        [Route("Dashboard/WidgetAccess/{UID}")]
        [HttpPost]
        public IActionResult WidgetAccess(string UID, bool Level)
        {
            // Level true adds the UID to the allowed list and false removes it. A log entry is
            // written only when the manager reports success, and the JSON status echoes that
            // result.
            var status = false;
            if(Level)
            {
                status = widgetsManager.AllowWidget(UID);
                if (status)
                    LogHelper.WriteStatus(User, this, "Widget (UID: " + UID + ") added to a list width allowed widgets.");
            } else
            {
                status = widgetsManager.ForbidWidget(UID);
                if (status)
                    LogHelper.WriteStatus(User, this, "Widget (UID: " + UID + ") removed from a list width allowed widgets.");
            }
            return Json(new { status = status });
        }

        [Route("Dashboard/SaveBoardSettings")]
        [HttpPost]
        public IActionResult SaveBoardSettings(bool Draggable, bool Sort, bool Refresh, bool CloseLeftSide, int RefreshInterval)
        {
            // Booleans are stored as the literal strings "true" and "false", which the == "true"
            // checks in DefaultBoardSettings depend on; the interval is stored as its decimal
            // text, so 180 becomes "180". The reply is always status true.
            widgetsManager.WriteCookie(Response, DRAG_KEY, Draggable ? "true" : "false");
            widgetsManager.WriteCookie(Response, AUTOSORT_KEY, Sort ? "true" : "false");
            widgetsManager.WriteCookie(Response, REFRESH_WIDGETS_KEY, Refresh ? "true" : "false");
            widgetsManager.WriteCookie(Response, CLOSE_LEFT_MENU_KEY, CloseLeftSide ? "true" : "false");
            widgetsManager.WriteCookie(Response, REFRESH_WIDGETS_INTERVAL_KEY, RefreshInterval.ToString());

            return Json(new
            {
                status = true
            });
        }

        [Route("Dashboard/DefaultBoardSettings")]
        [HttpPost]
        public IActionResult DefaultBoardSettings()
        {
            // Autosort, dragable and refresh are turned into bools, but refreshinterval and
            // leftmenuclose go back as raw cookie strings, so the client gets "false" for a
            // closed-menu default rather than false.
            return Json(new
            {
                status = true,
                autosort = widgetsManager.ReadCookie(Request, Response, AUTOSORT_KEY, "true") == "true",
                dragable = widgetsManager.ReadCookie(Request, Response, DRAG_KEY, "true") == "true",
                refresh = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_KEY, "false") == "true",
                refreshinterval = widgetsManager.ReadCookie(Request, Response, REFRESH_WIDGETS_INTERVAL_KEY, "180"),
                leftmenuclose = widgetsManager.ReadCookie(Request, Response, CLOSE_LEFT_MENU_KEY, "false")
            });
        }

        [Route("Dashboard/Load")]
        [HttpPost]
        public IActionResult Load()
        {
            // Loads the widgets saved for the signed-in user's name; RemoveForbidden matches users
            // by email, which shows that this name is treated as an email.
            return Json(new
            {
                status = true,
                widgets = widgetsManager.GetWidgets(User.Identity.Name)
            });
        }

        [Route("Dashboard/Rename/{ID:int}")]
        [HttpPost]
        public IActionResult Rename(int ID, string NewName)
        {
            // Replies with the name the manager returns rather than NewName itself, so the client
            // should display this value.
            return Json(new
            {
                status = true,
                newname = widgetsManager.Rename(ID, NewName)
            });
        }

        [Authorize(Roles = "admin")]
        [Route("Dashboard/RemoveForbidden")]
        [HttpPost]
        public async Task<IActionResult> RemoveForbidden()
        {
            // Collects the emails of all users in the "dashboardowner" role and passes that list
            // to the manager for the purge.
            var users = await userManager.GetUsersInRoleAsync("dashboardowner");
            var usernames = users.Select(item => item.Email).ToList();
            widgetsManager.RemoveForbiddenWidgets(usernames);

            LogHelper.WriteStatus(User, this, "Forbidden widgets was removing from the user dashboards.");

            return Json(
                new
                {
                    status = true
                }
                );
        }

        [Route("Dashboard/GetEmpty/{UID}")]
        [HttpPost]
        public IActionResult GetEmpty(string UID)
        {
            return Json(new
            {
                status = true,
                widget = widgetsManager.GetForAdd(UID)
            });
        }

        [Route("Dashboard/GetContent/{ID:int}/{UID}")]
        public IActionResult GetContent(int ID, string UID, string Title)
        {
            // The view path comes from the widget's runtime class name: an ObserversStatusWidget
            // instance resolves to ~/Views/Dashboard/Widgets/ObserversStatusWidget.cshtml. GetView
            // is called with an empty executing path and isMainPage false.
            var widget = widgetsManager.GetWidget(ID, UID);
            var name = widget.GetType().Name;
            var path = $"~/Views/Dashboard/Widgets/{name}.cshtml";
            var viewResult = compositeViewEngine.GetView("", path, false);


            if (viewResult.Success)
            {
                // A missing Title becomes an empty string. The license and observer services are
                // attached before Update so that the widget can use them while refreshing.
                widget.Title = Title ?? "";
                widget.SetupLicenseService(licenseService);
                widget.SetupObserversManager(observerServerManager);

                // Only the observers-status widget triggers this step, which loads the main
                // server's current observers into the observer manager before the widget reads
                // from it.
                if (name == "ObserversStatusWidget")
                {
                    observerServerManager.Update(mainServerStorage.GetObservers().ToObserverServerItem());
                }

                widget.Update();
                return PartialView(path, widget);
            }
            return PartialView("~/Views/Dashboard/Widgets/Error.cshtml");
        }

        [Route("Dashboard/SaveOrder")]
        [HttpPost]
        public IActionResult SaveOrder()
        {
            // The "data" form field goes to the manager as a raw string along with the user's
            // name; parsing it is left to the manager. The change is logged whatever the manager
            // does with it.
            var data = (string)Request.Form["data"];
            widgetsManager.SaveOrder(data, User.Identity.Name);

            LogHelper.WriteStatus(User, this, "Dashboard order has been changed.");

            return Json(
                new
                {
                    status = true
                }
                );
        }

        /// <summary>
        /// Works like GetContent, but renders the widget's configuration object from the
        /// WidgetsConfigs folder.
        /// </summary>
        [Route("Dashboard/GetConfiguration/{ID:int}/{UID}")]
        public IActionResult GetConfiguration(int ID, string UID)
        {
            var config = widgetsManager.GetConfigurationInvoke(ID, UID);
            var name = config.GetType().Name;
            var path = $"~/Views/Dashboard/WidgetsConfigs/{name}.cshtml";
            var viewResult = compositeViewEngine.GetView("", path, false);

            // WidgetID is set before the view check, so both the configuration view and the error
            // view receive it.
            ViewBag.WidgetID = ID;
            if (viewResult.Success == false)
                return PartialView("~/Views/Dashboard/WidgetsConfigs/Error.cshtml");

            return PartialView(path, config);
        }

        [Route("Dashboard/SaveConfiguration/{ID:int}")]
        [HttpPost]
        public IActionResult SaveConfiguration(int ID)
        {
            // The "model" form field goes to the manager as an unparsed string; the log entry and
            // the JSON status both follow the manager's bool result.
            var status = widgetsManager.SaveConfiguration(ID, (string)Request.Form["model"]); ;

            if (status)
                LogHelper.WriteStatus(User, this, $"The widget (id: {ID}) configuration updated.");

            return Json(new
            {
                status = status
            });
        }

        [Route("Dashboard/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            // Deletes by widget ID alone; the log entry records the signed-in user's name as the
            // dashboard owner.
            var status = widgetsManager.DeleteWidget(ID);

            if (status)
                LogHelper.WriteStatus(User, this, $"The widget (id: {ID}) removed from the user's (email: {User.Identity.Name}) dashboard.");

            return Json(new
            {
                status = status
            });
        }

        [Route("Dashboard/GetWidgetInfo/{UID}")]
        [HttpPost]
        public IActionResult GetWidgetInfo(string UID)
        {
            // Looks up widget metadata in the static factory by UID. An unknown UID gives null and
            // a bare status false; otherwise name, version, author and description are returned.
            var widget = WidgetFactory.GetWidgetData(UID);
            if (widget == null)
            {
                return Json(new
                {
                    status = false
                });
            }
            return Json(new
            {
                status = true,
                name = widget.Name,
                version = widget.Version,
                author = widget.Author,
                description = widget.Description
            });
        }
    }
}
