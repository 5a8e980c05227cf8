/*
 * Serves the tracing pages for a single call and exports the trace as a downloadable file. Each
 * trace view and each export runs the call through a fresh BillingEngine via RateCall, which logs
 * every step when any step ended in an exception. Export writes the trace to a temp file, stores
 * its path in session, and returns that path as JSON; DownloadExport later serves that file only
 * when the request names the same path and it lies in the temp export folder, then deletes it. The
 * injected CallsManager carries the export data, format and column headers into
 * TariscopeExportFileManager.Save.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Legacy;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class CallTracingController : BaseManagementController
    {
        private readonly CommunicationNodesManager communicationNodesManager;
        private readonly CallsManager callsManager;
        /// <summary>
        /// Set by ManagerExportResult while Save runs; stays false if the export manager never
        /// raises ExportResult, so Export then reports Success = false.
        /// </summary>
        private bool ExportSuccess;
        private const string EXPORT_FILE_KEY = "TariscopeCallTracingExportFile";

        public CallTracingController(CallsManager callsManager, CommunicationNodesManager communicationNodesManager)
        {
            this.callsManager = callsManager;
            this.communicationNodesManager = communicationNodesManager;
        }

        [Route("Tracing/{CallID:long}")]
        [HttpGet]
        public IActionResult Index(long CallID)
        {
            // Passes the call id to the view; no call data is loaded here.
            ViewBag.ID = CallID;
            return View();
        }
        [Route("Tracing/{CallID:long}/data")]
        [HttpGet]
        public IActionResult CallData(long CallID)
        {
            return PartialView(callsManager.GetSimpleCall(CallID));
        }
        [Route("Tracing/{CallID:long}/human")]
        [HttpGet]
        public async Task<IActionResult> TracingTable(long CallID)
        {
            // Each trace action reruns the billing separately, so the human and raw tables come
            // from two independent calculations.
            var result = await RateCall(CallID);
            ViewBag.IsSuccess = result.IsSuccess;
            return PartialView(result.TraceData);
        }
        [Route("Tracing/{CallID:long}/raw")]
        [HttpGet]
        public async Task<IActionResult> RAWTable(long CallID)
        {
            var result = await RateCall(CallID);
            ViewBag.IsSuccess = result.IsSuccess;
            ViewBag.ElapsedTime = result.ElapsedTime;
            return PartialView(result.TraceData);
        }

        [HttpPost]
        public async Task<IActionResult> Export(long CallID, string type)
        {
            try
            {
                var result = await RateCall(CallID);

                // CallsManager itself is handed to Save as the data source, so ToExport, Format
                // and ColumnHeaders must all be set on it before that call.
                callsManager.ToExport = result.TraceData;

                LocalizationForExport();

                var manager = new TariscopeExportFileManager();
                manager.ExportResult += ManagerExportResult;
                var ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        callsManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // The suffix is appended to whatever temp name was generated for "csv";
                        // the download still gets a ".csv" name because DownloadExport builds it
                        // from type.
                        ExportFilePath += ".txt";
                        callsManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        callsManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Any unrecognised type, including null, falls through to Excel.
                    default:
                        callsManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(callsManager.Format, callsManager, ExportFilePath);

                LogHelper.WriteStatus(
                    User,
                    this,
                    "Export call trasing to " + type + "."
                );

                // The stored path is what DownloadExport later compares against, so only the
                // latest export in this session can be downloaded.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception e)
            {
                // Failures anywhere above, including in RateCall or Save, are turned into a JSON
                // response instead of propagating.
                return Json(new { Success = false, error = e.Message, stack = e.StackTrace });
            }
        }
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // All three checks must pass: a non-blank path, a directory equal to the one
            // TempPathManager uses for this type, and an exact match with the path saved in
            // session by Export.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The bytes are read into memory first so the file can be deleted before the
                // response is returned.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // The name has no separators or zero padding: year, month, day, hour, minute and
                // second run together, then the type as the extension, e.g. "Export_call_tracing_"
                // + year + month + day + hour + minute + second + ".pdf".
                return File(fileBytes, "application/octet-stream", string.Format("Export_call_tracing_{0}{1}{2}{3}{4}{5}.{6}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            return null;
        }

        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            // Both sides are normalised with GetFullPath and compared by directory only, ignoring
            // case, so relative segments in file do not matter once resolved.
            var exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            var fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            return string.Equals(fileFolder, exportFolder, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Overwrites the first four header slots with localized text; this runs on every
            // export, so the headers follow the current request's culture.
            callsManager.ColumnHeaders[0] = Resource.Name;
            callsManager.ColumnHeaders[1] = Resource.EventType;
            callsManager.ColumnHeaders[2] = Resource.DBackupTableResult;
            callsManager.ColumnHeaders[3] = Resource.Data;
        }

        [NonAction]
        private async Task<TarifficationResult> RateCall(long CallID)
        {
            // The node cache is cleared before each calculation.
            communicationNodesManager.ClearCache(3);
            var _dataAccessFactory = new ClassicDataAccesLayerFactory(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
            var calc = new QuataRo.Tariscope.WebAdnimistration.CallBilling.BillingEngine(_dataAccessFactory, true);
            var result = await calc.TarifCallAsync(CallID);

            // When any step failed with an exception, every step is logged, not just the failing
            // ones, so the log shows the full sequence around the failure.
            if (result.TraceData.Any(x => x.Result == QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums.StepResultsEnum.Exception))
            {
                LogHelper.WriteStatus(User, this, string.Format("Trace call exception, call id - {0}, elapsed time - {1}", CallID, result.ElapsedTime));
                foreach (var r in result.TraceData)
                {
                    if (r.Result == QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums.StepResultsEnum.Exception)
                    {
                        LogHelper.WriteStatus(User, this, string.Format("{0} - {1} - {2}", r.Time, r.Step, r.Result));
                        // Exception steps carry the exception in Data; it is passed to
                        // Logger.Exception via "as", so a non-Exception Data value arrives there
                        // as null.
                        Logger.Exception(r.Data as Exception);
                    }
                    else
                    {
                        LogHelper.WriteStatus(User, this, string.Format("{0} - {1} - {2} - {3}", r.Time, r.Step, r.Result, r.Data));
                    }
                }
            }

            // The result is returned unchanged whether or not any step failed; callers read
            // IsSuccess themselves.
            return result;
        }
    }
}
