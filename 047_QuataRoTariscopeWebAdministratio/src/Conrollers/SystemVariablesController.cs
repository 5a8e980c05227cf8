/*
 * An MVC controller that lists, searches, sorts, edits and exports system variables, handing
 * storage and sort state to an injected SystemVariablesManager. Index and each successful add,
 * edit or delete call LoadVars to refresh the manager's list. Search rebuilds the search pool,
 * reads the sort cookies and renders a sorted partial table. Three fixed-key setters add their key
 * when IsFreeName reports it unused and edit it otherwise. Export writes a temp file and records
 * its path in session, and DownloadExport serves and deletes that file only when the path matches
 * the session value and lies inside the temp folder.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(Filters.AccessMenuItems))]
    public class SystemVariablesController : BaseManagementController
    {
        private readonly SystemVariablesManager systemVariablesManager;
        /// <summary>
        /// Set by ManagerExportResult while exporter.Save runs and read right after it; it starts
        /// false, so if the ExportResult event never fires the export response reports failure.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key shared by Export, which stores the written path, and DownloadExport, which
        /// accepts only that exact path.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeSystemVariablesExportFile";

        public SystemVariablesController(SystemVariablesManager systemVariablesManager)
        {
            this.systemVariablesManager = systemVariablesManager;
        }

        [Route("SystemVariables")]
        [HttpGet]
        public IActionResult Index()
        {
            systemVariablesManager.LoadVars();
            return View();
        }

        [HttpGet]
        public IActionResult Search(string s)
        {
            systemVariablesManager.Search = s;
            systemVariablesManager.UpdateSearchPool();
            // Must run before SortColumnName and IsAsc are read below, so that ViewBag and the
            // Sort call use the cookie state of this request.
            systemVariablesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = systemVariablesManager.SortColumnName;
            ViewBag.SortDir = systemVariablesManager.IsAsc;
            return PartialView("SysVarsTable", systemVariablesManager.Sort(systemVariablesManager.SearchPool));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The current sort state is loaded from cookies first so that SetSort applies the
            // clicked column against it and writes the result back through Response.
            systemVariablesManager.ReadCookies(Request, Response);
            systemVariablesManager.SetSort(Response,colName);  
            return Json(new { Success = true });
        }


        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Edit(string key, string value, bool IsEdit, string description)
        {
            // IsEdit selects between updating an existing key and creating a new one; only the
            // create path checks whether the key is taken.
            if (IsEdit)
            {
                // A null value is stored as an empty string when editing; the add path below
                // passes value through unchanged.
                if (value == null)
                    value = string.Empty;
                var res = systemVariablesManager.EditVar(key, value, description);
                if (res)
                    systemVariablesManager.LoadVars();
               
                // The status line is written whether or not EditVar succeeded.
                LogHelper.WriteStatus(User, this, ("System variable (key: " + key + ") was edited."));
                return Json(new { Success = res });
            }
            // IsFree lets the client tell a taken name from a failed insert: for an existing key
            // AddVar is skipped, giving Success false and IsFree false.
            var isFree = systemVariablesManager.IsFreeName(key);
            var add = false;
            if (isFree)
                add = systemVariablesManager.AddVar(key, value, description);
            if (add)
                systemVariablesManager.LoadVars();
            LogHelper.WriteStatus(User, this, ("Add new system variable - '" + key + "'."));
            return Json(new { Success = add, IsFree = isFree });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Delete(string key)
        {
            var res = systemVariablesManager.DeleteVar(key);
            if (res)
                systemVariablesManager.LoadVars();
            // Logged regardless of the DeleteVar result.
            LogHelper.WriteStatus(User, this, ("System variable (key: " + key + ") removed."));
            return Json(new { Success = res });
        }

        [HttpPost]
        public IActionResult GetVar(string key)
        {
            var res = systemVariablesManager.GetVariable(key);
            // A null result means no variable with that key was found.
            if (res == null)
                return Json(new { Success = false });

            return Json(new { Success = true, Key = res.Key, Value = res.Value, Description = res.Description });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SetInstanceName(string Name)
        {
            // Add-or-update on a fixed key, then the name is copied into
            // TariscopeSettings.Server.InstanceName; the JSON reply is Success true in every case.
            bool isfree = systemVariablesManager.IsFreeName("WebAdmin_InstanceName");
            if (isfree)
                systemVariablesManager.AddVar("WebAdmin_InstanceName", Name, "");
            else
                systemVariablesManager.EditVar("WebAdmin_InstanceName", Name, "");
            TariscopeSettings.Server.InstanceName = Name;
            return Json(new { Success = true });
        }

        [HttpPost]
        public IActionResult GetInternalExchnage()
        {
            // Reloading first makes the lookup read current storage rather than the list from an
            // earlier request.
            systemVariablesManager.LoadVars();
            var res = systemVariablesManager.GetVariable("convertinternaltolocal");
            if (res == null)
                return Json(new { Success = false });

            return Json(new { Success = true, Key = res.Key, Value = res.Value});
        }
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SetInternalExchnage(string Value)
        {
            // Same add-or-update pattern as SetInstanceName, for the convertinternaltolocal key.
            bool isfree = systemVariablesManager.IsFreeName("convertinternaltolocal");
            if (isfree)
                systemVariablesManager.AddVar("convertinternaltolocal", Value, "");
            else
                systemVariablesManager.EditVar("convertinternaltolocal", Value, "");
            return Json(new { Success = true });
        }
        [HttpPost]
        public IActionResult GetUpdateOriginNumber()
        {
            // Reloads before the lookup, as GetInternalExchnage does.
            systemVariablesManager.LoadVars();
            var res = systemVariablesManager.GetVariable("useroriginallocal");
            if (res == null)
                return Json(new { Success = false });

            return Json(new { Success = true, Key = res.Key, Value = res.Value });
        }
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SetUpdateOriginNumber(string Value)
        {
            // Same add-or-update pattern, for the useroriginallocal key.
            bool isfree = systemVariablesManager.IsFreeName("useroriginallocal");
            if (isfree)
                systemVariablesManager.AddVar("useroriginallocal", Value, "");
            else
                systemVariablesManager.EditVar("useroriginallocal", Value, "");
            return Json(new { Success = true });
        }


        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Column headers are localized before Save so the exported file carries translated
                // titles.
                LocalizationForExport();
                TariscopeExportFileManager exporter = new TariscopeExportFileManager();
                // Subscribing before Save is what lets ExportSuccess receive the outcome.
                exporter.ExportResult += ManagerExportResult;
                var ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                         systemVariablesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // For CSV the path from GetTempFileName gets ".txt" appended, so the
                        // stored and later downloaded path includes that suffix.
                        ExportFilePath = ExportFilePath + ".txt";
                         systemVariablesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                         systemVariablesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Any unrecognized type falls through to Excel, though the raw type string is
                    // still used in the log line.
                    default:
                         systemVariablesManager.Format = ExportTo.Excel;
                        break;
                }

                // The manager is passed as the data source as well as supplying the format.
                await exporter.Save( systemVariablesManager.Format,  systemVariablesManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Export system variables to " + type + ".");
                // Storing the path ties the download to this session; DownloadExport rejects any
                // other path.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Succes = ExportSuccess, ExportFilePath = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Exceptions are returned as JSON with the message and stack trace instead of
                // propagating.
                return Json(new { Succes = false, ErrMessage = ex.Message, StackTrace = ex.StackTrace });
            }

        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_tariscope_system_variables")
        {
            // Three conditions must hold: a non-blank path, a location inside the temp folder for
            // this type, and equality with the path saved in session.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                file = Path.GetFullPath(file);
                // Bytes are read into memory before the delete below, so each export file can be
                // downloaded once.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // Date and time parts are concatenated without padding or separators, then "." and
                // the type are appended as the extension.
                return File(fileBytes, "application/octet-stream", string.Format("{0}_{1}{2}{3}{4}{5}{6}.{7}", filename, DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            else
                return null;
        }
        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            // The allowed folder is taken from a fresh temp file name for the same type, so it
            // follows wherever TempPathManager places exports.
            var baseDir = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            if (string.IsNullOrEmpty(baseDir))
                return false;
            // A trailing separator stops a sibling folder sharing the prefix from matching, e.g.
            // base "C:\tmp\" does not prefix "C:\tmpx\a.pdf".
            baseDir = baseDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            var fullPath = Path.GetFullPath(file);
            // Both sides are full paths, so ".." segments in file are resolved before this
            // case-insensitive prefix test.
            return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Handler for the exporter's ExportResult event; copies the outcome into the field
            // that Export returns.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Writes indices 0 to 2, so ColumnHeaders needs at least three entries.
            systemVariablesManager.ColumnHeaders[0] = Resources.Resource.ProviderRatesName;
            systemVariablesManager.ColumnHeaders[1] = Resources.Resource.CustomerServicesTableDescription;
            systemVariablesManager.ColumnHeaders[2] = Resources.Resource.SysVarValue;
        }
    }
}
