/*
 * Serves the subscriber administration page for one PBX node, plus the AJAX endpoints that page
 * calls. Index stores the node id in session. Load and GetFreeSpaceData later read that id back,
 * so Index is expected to run earlier in the same session. Column visibility, sort state and
 * display options live in cookies. Each endpoint calls ReadCookies first so the manager holds the
 * saved state before it reads or writes columns. Load filters departments for non-admin users by
 * their allowed-department map, then renders either a flat table or a department tree.
 */
#pragma warning disable

using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [Authorize(Policy = "adminandcomp")]
    public partial class SubscribersController : BaseManagementController
    {
        /// <summary>
        /// Keys for session and cookie values; NODE_ID_KEY is the link between Index and the later
        /// Load and GetFreeSpaceData requests.
        /// </summary>
        private const string NODE_ID_KEY = "NodeIDKey";
        private const string ACTIVE_ONLY_DNS_KEY = "ActiveOnlyDns";
        private const string DISPLAY_SOURCE_KEY = "DisplaySourceKey";
        private const string DISPLAY_TYPE_KEY = "DisplayTypeKey";
        private const string MULTISELECT_KEY = "MultiselectAbonentsKey";

        private readonly SubscribersManager subscribersManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly LicenseService licenseService;
        private readonly RatePlanesManager ratePlansManager;
        private readonly BrokenDNsImportManager brokenDNsImportManager;

        public SubscribersController(BrokenDNsImportManager brokenDNsImportManager,
            SubscribersManager subscribersManager, 
            UserManager<TariscopeUser> userManager, 
            LicenseService licenseService,
            RatePlanesManager ratePlansManager)
        {

            this.subscribersManager = subscribersManager;
            this.userManager = userManager;
            this.licenseService = licenseService;
            this.ratePlansManager = ratePlansManager;
            this.brokenDNsImportManager = brokenDNsImportManager;
        }
        private bool ExportSuccess = false;
        [Route("Subscribers/{NodeID:int}")]
        public async Task<IActionResult> Index(int NodeID)
        {
            // The node is kept in session because Load and GetFreeSpaceData carry no node id in
            // their routes.
            HttpContext.Session.SetInt(NODE_ID_KEY, NodeID);

            ViewBag.NodeID = NodeID;
            // Loads saved column and sort state into the manager; GetTableColumns below depends on
            // this having run.
            subscribersManager.ReadCookies(Request, Response);

            ViewBag.columnArray = subscribersManager.GetTableColumns();

            // True only when every column flag is true, and false as soon as any column is hidden.
            ViewBag.AllColumns = subscribersManager.GetTableColumns().All(x => x);
            ViewBag.Restrict = await licenseService.IsRestrict();


            // An empty string is the fallback when the multiselect cookie is absent.
            ViewBag.MultiSelect = subscribersManager.ReadCookie(Request, Response, MULTISELECT_KEY, "");

            PBXnodes pbxNodes = new PBXnodes();
            List<PBXnodes> pbxNodeList = new List<PBXnodes>();
            pbxNodeList = pbxNodes.GetPBXNodeList();
            ViewBag.PBXNodes = pbxNodeList;

            var plans = subscribersManager.GetRatePlans();

            // The entry with key 1 is removed from the plan list handed to the view; all other
            // entries pass through unchanged.
            if (plans.ContainsKey(1))
                plans.Remove(1);

            ViewBag.Plans = plans;




            return View();
        }

        [Route("Subscribers/SetTableColumnVisability")]
        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // Reading cookies first restores the other columns, so the returned column set
            // reflects all saved choices, not only this one.
            subscribersManager.ReadCookies(Request, Response);
            subscribersManager.WriteCookie(Response, colName, visible.ToString());
            subscribersManager.Columns[colName] = visible;

            return Json(new { success = true, columns = subscribersManager.GetTableColumns() });
        }

        [Route("Subscribers/SetTableColumnVisabilityForAll")]
        [HttpPost]
        public IActionResult SetTableColumnVisabilityForAll(bool visible)
        {
            subscribersManager.ReadCookies(Request, Response);
            // The keys are snapshotted with ToList before the loop, which writes into Columns.
            foreach (var key in subscribersManager.Columns.Select(i => i.Key).ToList())
            {
                // The "name" column is skipped, so it keeps its current visibility whatever the
                // toggle value.
                if (key != "name")
                {
                    subscribersManager.WriteCookie(Response, key, visible.ToString());
                    subscribersManager.Columns[key] = visible;
                }
            }
            return Json(new { success = true, columns = subscribersManager.GetTableColumns() });
        }

        [Route("Subscribers/Load")]
        [HttpGet]
        public async Task<IActionResult> Load(string Search)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");

            // Admins get null here, which means no filtering; other users' AllowedDepartments JSON
            // is read as a map from department id to bool.
            var allowedDeps = isAdmin ? null
            : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            // The result is used below as the set of department ids checked with Contains.
            var allAllowed = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(allowedDeps);

            subscribersManager.ReadCookies(Request, Response);
            ViewBag.columnArray = subscribersManager.GetTableColumns();

            ViewBag.SortColName = subscribersManager.SortColumnName;
            ViewBag.SortDir = subscribersManager.IsAsc;
            ViewBag.Planes = subscribersManager.GetRatePlans2(true);

            // The node id comes from the session value written by Index.
            var nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
            if (isAdmin)
                ViewBag.Departments = subscribersManager.GetDepartments(nodeID);
            else
                ViewBag.Departments = subscribersManager.GetDepartments(nodeID).Where(item => allAllowed.Contains(item.Key))
                    .ToDictionary(x => x.Key, y => y.Value);



            // The default is "1" when the cookie is missing; a non-numeric cookie value makes
            // int.Parse throw a FormatException.
            int displaySource = int.Parse(subscribersManager.ReadCookie(Request, Response, DISPLAY_SOURCE_KEY, "1"));
            var displayType = subscribersManager.ReadCookie(Request, Response, DISPLAY_TYPE_KEY, "0");


            // Codes 0 to 4 map abonent type values to localized labels for the table view.
            ViewBag.AbonentTypes = new Dictionary<int, string>() {
                { 0,Resource.NaturalPerson },
                { 1,Resource.JuridicalPerson },
                { 2,Resource.ServicePerson },
                { 3,Resource.Budgetary },
                { 4,Resource.Preferential },
            };

            // Example: displayType "0" with a blank Search renders the tree; displayType "1" or
            // "2", or any non-blank Search, renders the flat table. Only displayType "2" passes
            // true as LoadTable's third argument.
            if (displayType != "0" || !string.IsNullOrWhiteSpace(Search))
                return PartialView("~/Views/Subscribers/Tables/SubscribersNoTreeTable.cshtml",
                    subscribersManager.Sort2(subscribersManager.LoadTable(nodeID, displaySource, displayType == "2", Search, isAdmin, allowedDeps)));
            else
            {
                // Search is reset before LoadRatePlans and UpdateSearchPool, so the pool is not
                // built with search text left over from an earlier use of this manager.
                ratePlansManager.Search = string.Empty;
                ratePlansManager.LoadRatePlans();
                ratePlansManager.UpdateSearchPool();
                ViewBag.Rates = ratePlansManager.SearchPool;
                return PartialView("~/Views/Subscribers/Tables/SubscribersTreeTable.cshtml",
                    subscribersManager.GetTopDepartment(nodeID));
            }


        }

        /// <summary>
        /// The {id} route segment binds to the ID parameter, since MVC parameter binding ignores
        /// case.
        /// </summary>
        [Route("Subscribers/GetDepartments/{id}")]
        [HttpPost]
        public IActionResult GetDepartments(int ID)
        {
            subscribersManager.ReadCookies(Request, Response);
            return Json(new
            {
                success = true,
                departments = subscribersManager.GetDepartmentsForTree(ID),
                columns = subscribersManager.GetTableColumns()
            });
        }

        [Route("Subscribers/GetFreeSpaceData")]
        [HttpPost]
        public async Task<IActionResult> GetFreeSpaceData()
        {

            // The license info supplies the provider flag and the abonent amount that the space
            // calculation needs.
            var info = await licenseService.GetInfoAsync();

            var ID = HttpContext.Session.GetInt(NODE_ID_KEY);
            var isProvider = info.IsProvider;
            var abonentAmount = info.AbonentsAmount;

            var result = subscribersManager.GetNodeSpaceInfo(ID, isProvider, abonentAmount);

            // The two tuple items are returned to the client as "first" and "second".
            return Json(new { success = true, first = result.Item1, second = result.Item2 });
        }

    }
}
