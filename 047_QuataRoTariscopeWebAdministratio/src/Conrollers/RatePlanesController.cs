/*
 * Serves the rate plan administration pages through one injected RatePlanesManager, whose loaded
 * plans, search text, sort state and export format the actions read and change. Index loads the
 * manager's data. The AJAX actions then filter, sort and render partial tables, or return JSON
 * whose "d" field reports the outcome. Admin-only actions change plans and their services, and
 * reload the manager's plan list after a change the manager reports as applied. Export writes the
 * plans to a temporary file and stores its path in the session, and DownloadExport must then be
 * called with that path to fetch and delete the file.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using System;
using System.Threading.Tasks;

using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// The AccessMenuItems filter is resolved from dependency injection and runs for every action
    /// of this controller.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    public class RatePlanesController : BaseManagementController
    {
        private readonly RatePlanesManager ratePlansManager;
        /// <summary>
        /// Set only by ManagerExportResult when the export manager raises ExportResult; it stays
        /// false if Save never raises the event, so Export then reports d = false.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key holding the last exported file path; DownloadExport serves only a file whose
        /// path equals this value.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeRatePlanesExportFile";

        public RatePlanesController(RatePlanesManager ratePlansManager) => this.ratePlansManager = ratePlansManager;

        [Route("RatePlanes"), HttpGet]
        public IActionResult Index()
        {
            // Refreshes services, attributes and plans on each page visit, then clears the service
            // pool, which LoadServicesTable shows for a plan that has no id yet.
            ratePlansManager.LoadServices();
            ratePlansManager.LoadAttributes();
            ratePlansManager.LoadRatePlans();
            ratePlansManager.ClearServicePool();
            return View();
        }

        [HttpGet]
        public IActionResult GetPreview()
        {
            // Cookies are read before GetTableColumns so the column list reflects the visibility
            // the client saved through SetTableColumnVisability.
            ratePlansManager.ReadCookies(Request, Response);
            ViewBag.columnArray = ratePlansManager.GetTableColumns();
            return PartialView($"RatePlansPreview");
        }

        [HttpGet]
        public IActionResult Search(string s)
        {
            // The search text is stored on the manager and UpdateSearchPool rebuilds SearchPool
            // from it; sorting is applied only when the table is rendered.
            ratePlansManager.Search = s;
            ratePlansManager.UpdateSearchPool();

            ratePlansManager.ReadCookies(Request, Response);
            ViewBag.columnArray = ratePlansManager.GetTableColumns();
            ViewBag.SortColName = ratePlansManager.SortColumnName;
            ViewBag.SortDir = ratePlansManager.IsAsc;

            return PartialView($"RatePlansTable", ratePlansManager.Sort(ratePlansManager.SearchPool));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Cookies are read first so SetSort starts from the client's current sort state;
            // Response is passed so the new choice can be written back.
            ratePlansManager.ReadCookies(Request, Response);
            ratePlansManager.SetSort(Response, colName);
            return Json(new { d = true });
        }

        /// <summary>
        /// Id 0 means a plan being created, so the pooled services are shown; otherwise the saved
        /// plan is loaded with its services.
        /// </summary>
        [HttpGet]
        public IActionResult LoadServicesTable(int id) => PartialView($"RatePlansEditServicesTable", id == 0 ? ratePlansManager.ServicesPool : ratePlansManager.GetRatePlane(id, true).Services);

        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // bool.ToString() stores the value as "True" or "False".
            ratePlansManager.WriteCookie(Response, colName, visible.ToString());
            return Json(new { d = true });
        }

        [HttpPost]
        public IActionResult GetRatePlaneName(int id)
        {
            string name = ratePlansManager.GetRatePlaneName(id);
            // d is false when the manager finds no name for the id.
            return Json(new { d = name != null, name });
        }

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult RenameRatePlane(int id, string newName)
        {
            // Counts as renamed only when the manager reports more than zero affected items; the
            // plan list is reloaded only then.
            bool isRenamed = ratePlansManager.RenameRatePlane(id, newName) > 0;
            if (isRenamed)
            {
                LogHelper.WriteStatus(User, this, $"Rate plane (id: {id}) renamed to '{newName}'.");
                ratePlansManager.LoadRatePlans();
            }
            return Json(new { d = true });
        }

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult DeleteRatePlane(int id)
        {
            bool isDeleted = ratePlansManager.DeleteRatePlane(id);
            if (isDeleted)
            {
                LogHelper.WriteStatus(User, this, $"Rate plane (id: {id}) removed.");
                ratePlansManager.LoadRatePlans();
            }
            // Unlike rename, the client learns whether the delete succeeded.
            return Json(new { d = isDeleted });
        }

        [Authorize(Roles = "admin"), HttpGet]
        public IActionResult AddRatePlane() => PartialView($"EditRatePlane", new RatePlaneModel());

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult AddRatePlane(RatePlaneModel rpm)
        {
            if (ratePlansManager.AddRatePlane(rpm) > 0)
            {
                // Attributes are reloaded along with plans after a successful add.
                ratePlansManager.LoadAttributes();
                ratePlansManager.LoadRatePlans();
            }
            LogHelper.WriteStatus(User, this, $"Add new rate plane - '{rpm.Name}'.");
            return RedirectToAction("Index");
        }

        [Authorize(Roles = "admin"), HttpGet]
        public IActionResult EditRatePlane(int id) => PartialView($"EditRatePlane", ratePlansManager.GetRatePlane(id, false));

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult EditRatePlane(RatePlaneModel rpm)
        {
            if (ratePlansManager.EditRatePlane(rpm) > 0)
            {
                ratePlansManager.LoadAttributes();
                ratePlansManager.LoadRatePlans();
            }
            LogHelper.WriteStatus(User, this, $"Rate plane (id: {rpm.ID}) was edited.");
            return RedirectToAction("Index");
        }

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult AddService(
            int ID, 
            int PlaneID, 
            int ServiceID, 
            decimal Amount, 
            string Description, 
            string From = null, 
            string To = null)
        {
            // DateTime.Parse throws on a null, empty or malformed string; each catch turns that
            // into null, so a missing From or To leaves that bound unset.
            DateTime? dtFrom, dtTo;
            try
            {
                dtFrom = DateTime.Parse(From);
            }
            catch
            {
                dtFrom = null;
            }
            try
            {
                dtTo = DateTime.Parse(To);
            }
            catch
            {
                dtTo = null;
            }
            var rpm = new RatePlaneServiceModel()
            {
                ID = ID,
                PlaneID = PlaneID,
                ServiceID = ServiceID,
                Name = RatePlanesManager.Services[ServiceID],
                Amount = Amount,
                Description = Description ?? string.Empty,
                From = dtFrom,
                To = dtTo,
            };

            // ID 0 marks a new service row and is added; any other ID edits the existing row.
            return Json(new { d = ID == 0 ? ratePlansManager.AddService(rpm) : ratePlansManager.EditService(rpm) });
        }

        [Authorize(Roles = "admin"), HttpPost]
        public IActionResult DeleteService(int ID, int PlaneID) => Json(new { d = ratePlansManager.DeleteService(ID, PlaneID) });

        [HttpPost]
        public IActionResult GetService(int ID, int PlaneID)
        {
            RatePlaneServiceModel service = ratePlansManager.GetService(ID, PlaneID);
            if (service == null) return Json(new { d = false });
            // Returns only the fields the edit form needs, after d = true.
            return Json(new { d = true, service.ServiceID, service.ID, service.Description, service.Amount, service.From, service.To });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Column headers are localized before export so the file uses the current resource
                // strings.
                LocalizationForExport();

                var tariscopeExportFileManager = new TariscopeExportFileManager();
                // Subscribing before Save lets ManagerExportResult record whether the export
                // succeeded.
                tariscopeExportFileManager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        ratePlansManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output is written to a path with ".txt" appended to the temp file
                        // name.
                        ExportFilePath += ".txt";
                        ratePlansManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        ratePlansManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Any unrecognized type falls through to Excel, while the temp file name is
                    // still built from the given type.
                    default:
                        ratePlansManager.Format = ExportTo.Excel;
                        break;
                }
                await tariscopeExportFileManager.Save(ratePlansManager.Format, ratePlansManager, ExportFilePath);

                LogHelper.WriteStatus(User, this, "Export rate planes to " + type + ".");
                // The path is stored for DownloadExport, which checks it against the requested
                // file.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { d = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Any failure is returned to the client as d = false with the exception message
                // and stack trace.
                return Json(new { d = false, message = ex.Message, stackTrace = ex.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // Only the file recorded in this session's last export can be downloaded.
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                string exportDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(TempPathManager.GetTempFileName(type)));
                string fullPath = System.IO.Path.GetFullPath(file);
                // The trailing separator keeps a sibling folder whose name merely starts with the
                // export folder's name from passing the prefix check.
                string exportDirectoryPrefix = exportDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
                // Case-insensitive comparison accepts the same directory written with different
                // letter case.
                if (!fullPath.StartsWith(exportDirectoryPrefix, StringComparison.OrdinalIgnoreCase))
                    return null;
                file = fullPath;
                // The whole file is read into memory before it is deleted, so it is removed from
                // disk as soon as it is served.
                var response = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // Date and time parts are joined without zero padding, so single-digit months,
                // days, hours, minutes or seconds add only one digit each.
                return File(response, "application/octet-stream", $"Export_rate_planes_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e) => ExportSuccess = e.Successful;

        [NonAction]
        private void LocalizationForExport()
        {
            // Indexes 0 to 5 must match the order of the columns the export writes.
            ratePlansManager.ColumnHeaders[0] = Resource.CustomerServicesTableID;
            ratePlansManager.ColumnHeaders[1] = Resource.CustomerServicesTableName;
            ratePlansManager.ColumnHeaders[2] = Resource.CustomerServicesTableDescription;
            ratePlansManager.ColumnHeaders[3] = Resource.RatePlanesTableServicesIncluded;
            ratePlansManager.ColumnHeaders[4] = Resource.RatePlanesTableUsageCount;
            ratePlansManager.ColumnHeaders[5] = Resource.RatePlanesTableServicesAttr;
        }
    }
}
