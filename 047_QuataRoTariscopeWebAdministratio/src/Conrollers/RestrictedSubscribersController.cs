/*
 * Serves one node's list of restricted subscribers. Index stores the node ID in session and
 * renders the page. The AJAX actions then read that node, plus cookie settings for load-all,
 * sorting and column visibility. Load merges subscriber and department entries, then sorts and
 * filters them into a partial table. Non-admin users are scoped by a dictionary deserialized from
 * their allowed-departments JSON. Export writes subscriber rows to a temp file and records its
 * path in session, and DownloadExport returns the file only when the requested name equals that
 * path, deleting it afterwards.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;

using Newtonsoft.Json;

using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [Authorize(Policy = "adminandcomp")]
    public class RestrictedSubscribersController : BaseManagementController
    {
        /// <summary>
        /// Session key through which Index hands the node ID to Load, Unrestrict and Export, since
        /// those requests carry no node in their route.
        /// </summary>
        private const string NODE_ID_KEY = "NodeIDKey";
        /// <summary>
        /// Cookie key for the load-all checkbox; its stored value is either "checked" or an empty
        /// string.
        /// </summary>
        private const string LOAD_ALL_KEY = "LoadALl";
        /// <summary>
        /// Session key holding the path of the last exported file, the only path DownloadExport
        /// will serve.
        /// </summary>
        private const string EXPORT_FILE_KEY = "RestrictedSubscribersExportFile";

        private readonly UserManager<TariscopeUser> userManager;
        private readonly RestrictedSubscribersManager restrictedSubscribersManager;

        /// <summary>
        /// Set by ManagerExportResult when the export manager raises its result event during Save,
        /// then returned in Export's JSON.
        /// </summary>
        public object ExportSuccess { get; private set; }

        public RestrictedSubscribersController(RestrictedSubscribersManager restrictedSubscribersManager, UserManager<TariscopeUser> userManager)
        {
            this.restrictedSubscribersManager = restrictedSubscribersManager;
            this.userManager = userManager;
        }

        [Route("RestrictedSubscribers/{NodeID:int}")]
        public IActionResult Index(int NodeID)
        {
            // Cookie settings are read into the manager before the column list is requested for
            // the view.
            restrictedSubscribersManager.ReadCookies(Request, Response);

            HttpContext.Session.SetInt(NODE_ID_KEY, NodeID);
            ViewBag.NodeID = NodeID;
            // The default "checked" means a visitor with no load-all cookie sees the box ticked.
            ViewBag.LoadAll = restrictedSubscribersManager.ReadCookie(Request, Response, LOAD_ALL_KEY, "checked");
            ViewBag.columnArray = restrictedSubscribersManager.GetTableColumns();
            return View("~/Views/Subscribers/RestrictedSubscribers.cshtml");
        }

        [Route("RestrictedSubscribers/Load")]
        public async Task<IActionResult> Load(string Search)
        {
            var user = await userManager.GetUserAsync(User);

            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Admins get a null access list; other users get a department-ID-to-flag map parsed
            // from their stored JSON, which the manager receives together with isAdmin.
            var accessList = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "") : null;

            int nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
            // True only for the exact value "checked"; SaveLoadAll stores "" for false, so for
            // example an unticked box gives loadAll false here.
            bool loadAll = restrictedSubscribersManager.ReadCookie(Request, Response, LOAD_ALL_KEY, "checked") == "checked";

            restrictedSubscribersManager.ReadCookies(Request, Response);

            ViewBag.columnArray = restrictedSubscribersManager.GetTableColumns();
            ViewBag.SortColName = restrictedSubscribersManager.SortColumnName;
            ViewBag.SortDir = restrictedSubscribersManager.IsAsc;

            // Subscribers are added first, then departments, and both kinds are sorted together as
            // one list.
            var subs = new List<RestrictedObject>();
            subs.AddRange(restrictedSubscribersManager.GetAbonents(nodeID, loadAll, isAdmin, accessList));
            subs.AddRange(restrictedSubscribersManager.GetDepartments(nodeID, loadAll, isAdmin, accessList));

            // Sorting runs on the combined list before the Search text is applied, and the result
            // becomes the table's model.
            return PartialView("~/Views/Subscribers/Tables/RestrictedSubscribersTable.cshtml", restrictedSubscribersManager.Search(restrictedSubscribersManager.Sort(subs), Search));
        }

        [Route("RestrictedSubscribers/SetLoadAll")]
        [HttpPost]
        public IActionResult SaveLoadAll(bool state)
        {
            // Writing "" rather than deleting the cookie keeps Load's default of "checked" from
            // applying after the user unticks the box.
            restrictedSubscribersManager.WriteCookie(Response, LOAD_ALL_KEY, state ? "checked" : "");
            return Json(new { success = true });
        }

        [Route("RestrictedSubscribers/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The current cookie state is read before SetSort writes the new sort column to the
            // response.
            restrictedSubscribersManager.ReadCookies(Request, Response);
            restrictedSubscribersManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [Route("RestrictedSubscribers/Unrestrict/{ID:int}")]
        [HttpPost]
        public IActionResult Unrestrict(int ID)
        {
            // The node comes from the session set by Index, and the subscriber ID comes from the
            // route.
            restrictedSubscribersManager.Unrestrict(HttpContext.Session.GetInt(NODE_ID_KEY), ID);
            LogHelper.WriteStatus(User, this, string.Format("Subscriber (id: {0}) was added to unrestrict queue.", ID));
            return Json(new { success = true });
        }

        [Route("RestrictedSubscribers/SetTableColumnVisability")]
        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // Each column's visibility is stored under the column name itself as the cookie key,
            // with bool.ToString() giving "True" or "False".
            restrictedSubscribersManager.WriteCookie(Response, colName, visible.ToString());
            restrictedSubscribersManager.ReadCookies(Request, Response);
            return Json(new { success = true });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                var user = await userManager.GetUserAsync(User);
                bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
                var accessList = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "") : null;

                restrictedSubscribersManager.ReadCookies(Request, Response);

                var nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
                bool loadAll = restrictedSubscribersManager.ReadCookie(Request, Response, LOAD_ALL_KEY, "checked") == "checked";

                // Only subscribers are exported; unlike Load, department entries are not added.
                restrictedSubscribersManager.ForExport = restrictedSubscribersManager.GetAbonents(nodeID, loadAll, isAdmin, accessList);
                // Headers are localized before Save so the file uses the current culture's texts.
                LocalizationForExport();

                var ExportManager = new TariscopeExportFileManager();
                // The handler is attached before Save so ExportSuccess holds this export's outcome
                // when the JSON is built.
                ExportManager.ExportResult += ManagerExportResult;
                string ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(type);

                // "csv" gets ".txt" appended to the temp path, and any unlisted type such as
                // "docx" falls through to Excel.
                switch (type)
                {
                    case "html":
                        restrictedSubscribersManager.Format = ExportTo.Html;
                        break;

                    case "csv":
                        ExportFilePath += ".txt";
                        restrictedSubscribersManager.Format = ExportTo.Csv;
                        break;

                    case "pdf":
                        restrictedSubscribersManager.Format = ExportTo.Pdf;
                        break;

                    case "xlsx":
                    default:
                        restrictedSubscribersManager.Format = ExportTo.Excel;
                        break;
                }

                await ExportManager.Save(restrictedSubscribersManager.Format, restrictedSubscribersManager, ExportFilePath);
                // Recording the exact path lets DownloadExport check that the client asks only for
                // the file this session produced.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);

                LogHelper.WriteStatus(User, this, "Export restricted subscribers to " + type + ".");
                return Json(new { IsSuccess = ExportSuccess, FileName = ExportFilePath });
            }
            catch (System.Exception ex)
            {
                // Failures are reported as ok false with the exception's message and stack trace
                // instead of IsSuccess and FileName.
                return Json(new { ok = false, message = ex.Message, stackTrace = ex.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            var exportedFile = HttpContext.Session.GetString(EXPORT_FILE_KEY);
            // An ordinal, case-sensitive match against the session value means only the most
            // recent export of this session can be fetched.
            if (!string.IsNullOrWhiteSpace(file) && string.Equals(file, exportedFile, System.StringComparison.Ordinal))
            {
                // Removing the key first makes a second request for the same path fail the match.
                HttpContext.Session.Remove(EXPORT_FILE_KEY);
                // The bytes are loaded into memory before the file is deleted, so the response
                // still has content once the file is gone.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // Time parts are not zero-padded; hour 9 and minute 5 give "95". The extension
                // comes from the type argument, not from the stored path.
                return File(
                    fileBytes,
                    "application/octet-stream",
                    $"Export_restricted_subscribers_{System.DateTime.Now.Year}{System.DateTime.Now.Month}{System.DateTime.Now.Day}{System.DateTime.Now.Hour}{System.DateTime.Now.Minute}{System.DateTime.Now.Second}.{type}"
                    );
            }
            // A missing or mismatched file name yields a null result instead of a file.
            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Ten headers are set by index, 0 through 9, in the same column order the export uses.
            restrictedSubscribersManager.ColumnHeaders[0] = Resource.ID;
            restrictedSubscribersManager.ColumnHeaders[1] = Resource.RestrictAbonentName;
            restrictedSubscribersManager.ColumnHeaders[2] = Resource.NumberOrIP;
            restrictedSubscribersManager.ColumnHeaders[3] = Resource.RestrictionID;
            restrictedSubscribersManager.ColumnHeaders[4] = Resource.Category;
            restrictedSubscribersManager.ColumnHeaders[5] = Resource.Credit;
            restrictedSubscribersManager.ColumnHeaders[6] = Resource.Debit;
            restrictedSubscribersManager.ColumnHeaders[7] = Resource.RestrictGroup;
            restrictedSubscribersManager.ColumnHeaders[8] = Resource.RestrictionDate;
            restrictedSubscribersManager.ColumnHeaders[9] = Resource.ADDepartment;
        }
    }
}
