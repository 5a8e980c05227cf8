/*
 * Serves the admin page for damaged days, which are stored per PBX and keyed by year, month, day
 * and PBX id. Index renders the page and Load returns the sorted, filtered table as a partial
 * view. The add, update and delete actions pass their work to DamagedDaysManager, log only on
 * success and return JSON. Exporting takes two requests: Export writes a temp file and saves its
 * path in the session, then DownloadExport serves that file only if the path matches and sits in
 * the export folder, and deletes it once read.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// TypeFilter builds the LicenseOverflowGlobal filter through dependency injection and runs it
    /// for every action; the Authorize attribute also requires the "adminandai" policy for the
    /// whole controller.
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandai")]
    public class DamagedDaysController : BaseManagementController
    {
        private readonly DamagedDaysManager damagedDaysManager;
        
        private readonly DevicesManager devicesManager;
        
        private readonly UserManager<TariscopeUser> userManager;

        /// <summary>
        /// Set only by ManagerExportResult while the export manager's Save runs, and read after
        /// Save completes; it stays false if no successful result event is raised.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// DownloadExport compares the requested path with the value under this key, so a session
        /// can download only its most recent export.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeDamagedDaysExportFile";
        public DamagedDaysController(DamagedDaysManager damagedDaysManager, DevicesManager devicesManager, UserManager<TariscopeUser> userManager)
        {
            this.damagedDaysManager = damagedDaysManager;
            this.devicesManager = devicesManager;
            this.userManager = userManager;
        }

        [Route("DamagedDays")]
        [HttpGet]
        public IActionResult Index()
        {
            // The view reads the device list from ViewBag.PBXs.
            ViewBag.PBXs = devicesManager.LoadAllDevices(true, new Dictionary<int, bool>());
            return View();
        }

        [Route("DamagedDays/Load")]
        [HttpGet]
        public IActionResult Load(string s)
        {
            // ReadCookies has to run first so that SortColumnName and IsAsc hold the client's
            // stored sort before they are copied into ViewBag and used by Sort.
            damagedDaysManager.ReadCookies(Request, Response);
            ViewBag.columnArray = damagedDaysManager.GetTableColumns();
            ViewBag.SortColName = damagedDaysManager.SortColumnName;
            ViewBag.SortDir = damagedDaysManager.IsAsc;
            ViewBag.PBXs = devicesManager.LoadAllDevices(true, new Dictionary<int, bool>());
            // Rows pass through three steps in this order: Load gets every row, Search filters
            // them by s, and Sort orders the result by the column from the cookie.
            return PartialView("DamagedDaysTable", damagedDaysManager.Sort(damagedDaysManager.Search(damagedDaysManager.Load(), s)));
        }

        [Route("DamagedDays/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The stored sort state is loaded before SetSort writes the new column back through
            // the response cookies.
            damagedDaysManager.ReadCookies(Request, Response);
            damagedDaysManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [Route("DamagedDays/Add/{Year:int}/{Month:int}/{Day:int}/{PBXID:int}")]
        [HttpPost]
        public IActionResult Add(int Year, int Month, int Day, int PBXID, string Description)
        {
            // The route only requires whole numbers, and Convert.ToByte throws OverflowException
            // for a month or day outside 0 to 255; this action does not catch it. Whether the date
            // is valid is left to the manager.
            var res = damagedDaysManager.Add(Year, Convert.ToByte(Month), Convert.ToByte(Day), PBXID, Description);

            if (res)
                LogHelper.WriteStatus(User, this, string.Format("Added a new damaged day: {0}.{1}.{2}", Year, Month, Day));

            return Json(new { success = res });
        }

        [Route("DamagedDays/Update/{Year:int}/{Month:int}/{Day:int}/{PBXID:int}/{NYear:int}/{NMonth:int}/{NDay:int}/{NPBXID:int}")]
        [HttpPost]
        public IActionResult Update(int Year, byte Month, byte Day, int PBXID, int NYear, byte NMonth, byte NDay, int NPBXID, string Description)
        {
            // The first four route values pick the existing row; the N-prefixed values and
            // Description are its new key and text. Month and day are already bytes at model
            // binding, so a value above 255 fails binding rather than conversion.
            var res = damagedDaysManager.Update(Year, Convert.ToByte(Month), Convert.ToByte(Day), PBXID, NYear, Convert.ToByte(NMonth), Convert.ToByte(NDay), NPBXID, Description);

            if (res)
                LogHelper.WriteStatus(User, this, string.Format("Updated the damaged day: {0}.{1}.{2} to {3}.{4}.{5}", Year, Month, Day, NYear, NMonth, NDay));

            return Json(new { success = res });
        }

        [Route("DamagedDays/Delete/{Year:int}/{Month:int}/{Day:int}/{PBXID:int}")]
        [HttpPost]
        public IActionResult Delete(int Year, int Month, int Day, int PBXID)
        {
            // Year, month, day and PBX id together identify the one row to remove.
            var res = damagedDaysManager.Delete(Year, Convert.ToByte(Month), Convert.ToByte(Day), PBXID);

            if (res)
                LogHelper.WriteStatus(User, this, string.Format("The damaged day {0}.{1}.{2} deleted", Year, Month, Day));

            return Json(new { success = res });
        }

        [Route("DamagedDays/DeleteAll")]
        [HttpPost]
        public IActionResult DeleteAll()
        {
            // Removes every damaged day, whatever its PBX.
            var res = damagedDaysManager.DeleteAll();

            if (res)
                LogHelper.WriteStatus(User, this, "The all damaged days deleted");

            return Json(new { success = res });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // The manager loads its export data, and then its headers and format are set on
                // that same object, because the object itself is passed to Save as the data
                // source.
                damagedDaysManager.LoadForExport();
                LocalizationForExport();
                TariscopeExportFileManager TariscopeExportFileManager = new TariscopeExportFileManager();
                // The handler is attached before Save so that the result event can set
                // ExportSuccess.
                TariscopeExportFileManager.ExportResult += ManagerExportResult;

                string ExportFilePath = TempPathManager.GetTempFileName(type);

                // Any type not listed, like "xlsx", becomes an Excel export, but the temp path was
                // already built from the original type string. For "csv" the path gets an extra
                // ".txt" suffix.
                switch (type)
                {
                    case "xlsx":
                    default:
                        damagedDaysManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        damagedDaysManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        damagedDaysManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        damagedDaysManager.Format = ExportTo.Pdf;
                        break;     
                }

                await TariscopeExportFileManager.Save(damagedDaysManager.Format, damagedDaysManager, ExportFilePath);

                LogHelper.WriteStatus(User, this, "Export damaged days to " + type);

                // The path must be in the session before the client calls DownloadExport, or the
                // session check there fails.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception ex)
            {
                // On any exception the session key is left as it was, and the response carries the
                // exception message and stack trace.
                return Json(new { success = false, message = ex.Message, trace = ex.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type) 
        {
            // Three checks must all pass: the path is not blank, it is in the same folder as this
            // type's temp files, and it equals the path stored in the session.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The bytes are read into memory before the file is deleted, so each export file
                // can be downloaded only once.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                // The download name joins the local time parts without zero padding, so the names
                // vary in length; for example, hour 9 and minute 7 give "97".
                return File(fileBytes, "application/octet-stream", "Export_damaged_days_" + string.Format("{0}{1}{2}{3}{4}{5}", DateTime.Now.Year,
                                                                                                                DateTime.Now.Month,
                                                                                                                DateTime.Now.Day,
                                                                                                                DateTime.Now.Hour,
                                                                                                                DateTime.Now.Minute,
                                                                                                                DateTime.Now.Second) + "." + type);
            }

            // Returns null when any check fails.
            return null;
        }

        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            // The export folder comes from a fresh temp file name of the same type. GetFullPath
            // resolves relative paths and ".." parts on both sides before the case-insensitive
            // compare.
            var exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            var fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            return !string.IsNullOrEmpty(exportFolder) && string.Equals(exportFolder, fileFolder, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Called when the export manager raises ExportResult during Save.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Indexes 0 to 4 must follow the export column order Year, Month, Day, Equipment,
            // Description, so ColumnHeaders needs at least five entries.
            damagedDaysManager.ColumnHeaders[0] = Resource.Year;
            damagedDaysManager.ColumnHeaders[1] = Resource.Month;
            damagedDaysManager.ColumnHeaders[2] = Resource.Day2;
            damagedDaysManager.ColumnHeaders[3] = Resource.Equipment;
            damagedDaysManager.ColumnHeaders[4] = Resource.Description;
        }
    }
}
