/*
 * Serves the administration pages for scheduled tasks: listing, sorting and searching them;
 * adding, editing, running, stopping and deleting them; checking the settings for each action
 * type; managing currency profiles; exporting the task table; and storing printer settings. Almost
 * every action passes its work to the injected TariscopeTasksManager and returns the outcome as
 * JSON, a partial view or a view. Currency profile actions share the manager's
 * SelectedCurrencyProfile, which is created or loaded, then has codes edited or deleted, then is
 * saved. Export writes a temporary file and records its path in the session. DownloadExport serves
 * only that recorded path.
 */
using System;
using System.Linq;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// AccessMenuItems is resolved from the service container, so it must be registered there.
    /// TypeFilter creates LicenseOverflowGlobal without registration. Both filters run around every
    /// action of this controller.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class TariscopeTasksController : Controllers.Base.BaseManagementController
    {
        /// <summary>
        /// Carries the properties that these actions set and read, such as sort state, filters,
        /// currency profiles, export format and ForExport.
        /// </summary>
        private readonly TariscopeTasksManager tariscopeTasksManager;
        private readonly IHttpContextAccessor accessor;
        private readonly UserManager<TariscopeUser> userManager;
        /// <summary>
        /// Set by ManagerExportResult when the export manager raises ExportResult, and read by
        /// Export after Save is awaited. It stays false if the event has not been raised by then.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key under which Export stores the last export file path. DownloadExport compares
        /// the requested path with this value.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeTasksExportFile";

        public TariscopeTasksController(TariscopeTasksManager tariscopeTasksManager, IHttpContextAccessor accessor, UserManager<TariscopeUser> userManager)
        {
            this.tariscopeTasksManager = tariscopeTasksManager;
            this.accessor = accessor;
            this.userManager = userManager;

            // Runs each time the controller is constructed, which in ASP.NET Core is once per
            // request by default, so CreateADSyncFolder is called before every action.
            this.tariscopeTasksManager.CreateADSyncFolder();
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // ReadCookies runs before SetSort, so whatever it loads from the request is in place
            // when the clicked column is applied.
            tariscopeTasksManager.ReadCookies(Request, Response);

            tariscopeTasksManager.SetSort(Response, colName);
            return Json(new
            {
                res = true
            });
        }

        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // The flag is written as "True" or "False" (bool.ToString) under colName, and the
            // cookies are then read again.
            tariscopeTasksManager.WriteCookie(Response, colName, visible.ToString());
            tariscopeTasksManager.ReadCookies(Request, Response);

            return Json(new
            {
                res = true
            });
        }

        [Route("Tasks/List")]
        [HttpGet]
        public IActionResult List()
        {
            tariscopeTasksManager.ReadCookies(Request, Response);

            ViewBag.columnArray = tariscopeTasksManager.GetTableColumns();

            // These resource strings are assigned on the manager on every list load, before the
            // view renders.
            tariscopeTasksManager.ServiceLastResultQ = Resources.Resource.ManuallyQueued;
            tariscopeTasksManager.ServiceLastResultS = Resources.Resource.ManuallyStopped;

            // Indices 15 and 16 are filled here and LocalizationForExport fills 0 to 14, so
            // ColumnHeaders needs at least 17 entries.
            tariscopeTasksManager.ColumnHeaders[15] = Resources.Resource.JobNoFilter;
            tariscopeTasksManager.ColumnHeaders[16] = Resources.Resource.JobCustomFilter;

            return View("TaskList");
        }

        [HttpGet]
        public IActionResult Search(string s)
        {
            tariscopeTasksManager.ReadCookies(Request, Response);

            ViewBag.columnArray = tariscopeTasksManager.GetTableColumns();

            ViewBag.SortColName = tariscopeTasksManager.SortColumnName;
            ViewBag.SortDir = tariscopeTasksManager.IsAsc;
            // Tasks are loaded, filtered by the search text s, then sorted with the state read
            // from cookies. The sort column and direction also go to ViewBag so the table header
            // can show them.
            return PartialView("TasksTable", tariscopeTasksManager.Sort(tariscopeTasksManager.Search(tariscopeTasksManager.LoadTasks(), s)));
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SetActive(int id)
        {
            // Each admin task action writes its log entry before calling the manager, so the entry
            // exists even when the call does not succeed.
            LogHelper.WriteStatus(User, this, $"Chnage status for task, id: {id}.");
            var res = tariscopeTasksManager.ActiveTask(id);
            return Json(new
            {
                res = res
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult RunTask(int id)
        {
            LogHelper.WriteStatus(User, this, $"Run task, id: {id}.");
            return Json(new
            {
                res = tariscopeTasksManager.RunTask(id)
            });
        }


        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult StopTask(int id)
        {
            LogHelper.WriteStatus(User, this, $"Stop task, id: {id}.");
            var res = tariscopeTasksManager.StopTask(id);
            return Json(new
            {
                res = res
            });
        }

        [HttpGet]
        public IActionResult SearchAbonents(string s)
        {
            return PartialView("TaskAbonentsTable", tariscopeTasksManager.GetAbonents(s));
        }

        [HttpPost]
        public IActionResult GetTaskName(int id)
        {
            // success is true here whatever GetTaskName returns, and message carries its result.
            var res = tariscopeTasksManager.GetTaskName(id);
            return Json(new
            {
                success = true,
                message = res
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteTask(int id)
        {
            LogHelper.WriteStatus(User, this, $"Delete task, id: {id}.");
            var res = tariscopeTasksManager.DeleteTask(id);
            return Json(new
            {
                res = res
            });
        }


        [Authorize(Roles = "admin")]
        [HttpGet]
        [Route("Tasks/Add")]
        public IActionResult AddTask()
        {
            // A new task starts with IDForEdit 0 and an empty custom filter, both set before
            // LoadFilters is called.
            tariscopeTasksManager.IDForEdit = 0;
            tariscopeTasksManager.CustomFilter = "";
            tariscopeTasksManager.LoadFilters();
            ViewBag.Filters = tariscopeTasksManager.Filters;

            tariscopeTasksManager.LoadCurrencyProfiles();
            ViewBag.CProfiles = tariscopeTasksManager.CurrencyProfiles;

            ViewBag.ADProfiles = SyncronizeConfiguration.GetProfiles();
            // Maps every existing task ID to its name for the view. ToDictionary requires the IDs
            // to be unique.
            ViewBag.Tasks = tariscopeTasksManager.LoadTasks().ToDictionary(x => x.ID, y => y.Name);

            return View("TaskEdit", new TariscopeTaskModel());
        }


        [Authorize(Roles = "admin")]
        [HttpPost]
        [Route("Tasks/Add")]
        public IActionResult AddTask(TariscopeTaskModel model)
        {
            // SaveTask reads extra form values from Request and dispatches on model.ActionType.
            // The redirect is issued after it returns.
            SaveTask(model, Request);
            LogHelper.WriteStatus(User, this, $"Added new task - '{model.Name}'.");
            // List's route has no id segment, so id = 2 ends up in the query string.
            return RedirectToAction("List", new { id = 2 });
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        [Route("Tasks/Edit/{id:int}")]
        public async Task<IActionResult> EditTask(int id)
        {
            // The loaded model supplies FilterText, which becomes the manager's CustomFilter
            // before filters are loaded.
            var model = tariscopeTasksManager.GetTask(id);

            tariscopeTasksManager.IDForEdit = id;
            tariscopeTasksManager.CustomFilter = model.FilterText;
            tariscopeTasksManager.LoadFilters();
            ViewBag.Filters = tariscopeTasksManager.Filters;

            tariscopeTasksManager.LoadCurrencyProfiles();
            ViewBag.CProfiles = tariscopeTasksManager.CurrencyProfiles;

            ViewBag.ADProfiles = SyncronizeConfiguration.GetProfiles();
            // Unlike AddTask, this map leaves out the task being edited, so it does not appear
            // among the choices passed to the view.
            ViewBag.Tasks = tariscopeTasksManager.LoadTasks().Where(x => x.ID != id).ToDictionary(x => x.ID, y => y.Name);
            var user = await userManager.GetUserAsync(User);

            var admin = await userManager.IsInRoleAsync(user, "admin");
            // AllowedDevices holds a JSON object of device id to flag. A null value becomes "",
            // which Newtonsoft deserializes to null, so the fallback yields an empty dictionary.
            var devices = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>();


            // Only keys are kept, whatever their flags: {"3":true,"7":false} gives "3,7", and no
            // devices gives "".
            ViewBag.Devices = string.Join(
                ",",
                devices.Select(i => i.Key)
            );
            return View("TaskEdit", model);
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        [Route("Tasks/Edit/{id:int}")]
        public IActionResult EditTask(int id, TariscopeTaskModel model)
        {
            // The route id is not passed on; SaveTask and the log entry use the model's own ID.
            SaveTask(model, Request);
            LogHelper.WriteStatus(User, this, $"Task was edited, id: {model.ID}.");
            return RedirectToAction("List", new { id = 2 });
        }

        [HttpPost]
        public IActionResult ValidateJob(int type, string fields)
        {
            // Every failed check adds a message, so all problems come back at once. result is true
            // only when the list stays empty.
            var messages = new List<string>();

            // fields must be a JSON object of field name to string value. Each case reads its keys
            // with the indexer, so the posted object must contain every key that the chosen action
            // checks.
            var fieldsDictionary = JsonConvert.DeserializeObject<Dictionary<string, string>>(fields);

            // type is cast to TaskActionEnum. Action types without a case here, such as
            // ChargeServices or Group, add no messages and always validate.
            switch ((TaskActionEnum)type)
            {
                case TaskActionEnum.Report:
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["ReportName"]))
                        messages.Add(Resources.Resource.JobValidateReport_EmptyReportName);

                    // Directory.Exists checks the server's file system, so the report folder must
                    // exist on the machine running this application.
                    if (!Directory.Exists(fieldsDictionary["ReportPath"]))
                        messages.Add(String.Format(Resources.Resource.JobValidateReport_PathNotExists, fieldsDictionary["ReportPath"]));

                    if (string.IsNullOrWhiteSpace(fieldsDictionary["ReportMask"]))
                        messages.Add(Resources.Resource.JobValidateReport_EmptySavingReportName);

                    // bool.Parse accepts "true" or "false" in any letter case. With IsNeedLinked
                    // true, a LinkedAbonent of "0" adds the EmptyLinked message.
                    if (bool.Parse(fieldsDictionary["IsNeedLinked"]) && fieldsDictionary["LinkedAbonent"] == "0")
                        messages.Add(Resources.Resource.JobValidateReport_EmptyLinked);
                    break;

                case TaskActionEnum.FullBackup:
                case TaskActionEnum.DifferentialBackup:
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["BackupName"]))
                        messages.Add(Resources.Resource.JobValidateReport_EmptyBackName);

                    // For backup paths only blankness is checked, not existence. The path message
                    // is still formatted with the posted value.
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["BackupPath"]))
                        messages.Add(String.Format(Resources.Resource.JobValidateReport_PathNotExists, fieldsDictionary["BackupPath"]));

                    break;
                case TaskActionEnum.BackupCalls:
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["ArchiveName"]))
                        messages.Add(Resources.Resource.JobValidateReport_EmptyArchiveName);

                    if (string.IsNullOrWhiteSpace(fieldsDictionary["ArchivePath"]))
                        messages.Add(String.Format(Resources.Resource.JobValidateReport_PathNotExists, fieldsDictionary["ArchivePath"]));
                    break;

                case TaskActionEnum.UpdateCurrency:
                    // A Profile of "-2" skips both checks. A blank value or "-1" adds
                    // EmptyProfile. Any other value, such as "USD", must resolve through
                    // GetProfilePath to an existing file, or MissingProdile is added.
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["Profile"]) || fieldsDictionary["Profile"] != "-2")
                    {
                        if (string.IsNullOrWhiteSpace(fieldsDictionary["Profile"]) || fieldsDictionary["Profile"] == "-1")
                        {
                            messages.Add(Resources.Resource.JobValidateReport_EmptyProfile);
                        }
                        else if (!System.IO.File.Exists(QuataRo.Tariscope.Common.CurrencyConfiguration.GetProfilePath(fieldsDictionary["Profile"])))
                        {
                            messages.Add(Resources.Resource.JobValidateReport_MissingProdile);
                        }
                    }
                    break;

                case TaskActionEnum.Execute:
                    if (string.IsNullOrWhiteSpace(fieldsDictionary["EXEPath"]))
                    {
                        messages.Add(Resources.Resource.JobValidateReport_EmptyEXE);
                    }
                    else if (!System.IO.File.Exists(fieldsDictionary["EXEPath"]))
                    {
                        messages.Add(Resources.Resource.JobValidateReport_EXEMiss);
                    }
                    else
                    {
                        var ext = Path.GetExtension(fieldsDictionary["EXEPath"]);
                        // The comparison is exact and case-sensitive, so "run.bat" passes, while
                        // "run.BAT" or "run.ps1" add the EXEExt message.
                        if (ext != ".exe" && ext != ".bat" && ext != ".cmd")
                        {
                            messages.Add(Resources.Resource.JobValidateReport_EXEExt);
                        }
                    }

                    break;
                case TaskActionEnum.SynchronizeSubscribersAD:
                    // The chosen profile must be non-blank and contained in what GetProfiles
                    // returns.
                    var profiles = SyncronizeConfiguration.GetProfiles();
                    var profile = fieldsDictionary["Profile"];

                    if (string.IsNullOrWhiteSpace(profile) || !profiles.Contains(profile))
                        messages.Add(Resources.Resource.ADJobProfileNotSelected);
                    break;
                case TaskActionEnum.Newsletter:
                    // A missing Source value becomes "", which never equals "0".
                    var source = fieldsDictionary["Source"] ?? "";

                    // Only source "0" is checked. Its SQL must contain "email" in any letter case,
                    // so "SELECT ID, EMail FROM ..." passes. Any other source adds nothing.
                    if (source == "0" /*SQL*/ && (string.IsNullOrWhiteSpace(fieldsDictionary["SQL"]) || !fieldsDictionary["SQL"].ToLower().Contains("email")))
                        messages.Add(Resources.Resource.NoEmailField);
                    break;
            }

            return Json(new
            {
                result = messages.Count == 0,
                messages = messages
            });
        }

        [HttpGet]
        public IActionResult GetSQLEditor(string filtername)
        {
            // Loads the SQL text for the named filter and renders it in the shared SQLEditor
            // partial.
            var sql = tariscopeTasksManager.LoadSQLFilter(filtername);
            return PartialView("SQLEditor", sql);
        }

        [HttpGet]
        public IActionResult GetSQLEditorForGroup(string sql = "")
        {
            // A blank sql argument falls back to a query that selects ID and EMail of abonents
            // whose ConnectDate to DisconnectDate range includes the current time. This default
            // passes ValidateJob's Newsletter email check.
            return PartialView("SQLEditor", string.IsNullOrWhiteSpace(sql) ? "SELECT ID, EMail FROM dbo.ab_mc_abonents WHERE GETDATE() BETWEEN ConnectDate AND DisconnectDate" : sql);
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SaveCustomFilter(string filter)
        {
            // The filter is only stored on the manager; nothing is saved here. The next AddTask or
            // EditTask GET overwrites it.
            tariscopeTasksManager.CustomFilter = filter;
            return Json(new
            {
                res = true
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult CreateEmptyCurrencyProfile()
        {
            // Replaces the selected profile with an empty one whose Elements list is non-null.
            tariscopeTasksManager.SelectedCurrencyProfile = new CurrencyConfiguration()
            {
                Elements = new System.Collections.Generic.List<CurrencyItem>()
            };
            LogHelper.WriteStatus(User, this, $"Created empty currency profile.");
            return Json(new
            {
                result = true
            });
        }

        [HttpPost]
        public IActionResult LoadCurrencyProfile(string name)
        {
            tariscopeTasksManager.LoadCurrencyProfile(name);

            // result is false when LoadCurrencyProfile left SelectedCurrencyProfile null. The
            // whole profile object is serialized into the response.
            return Json(new
            {
                result = tariscopeTasksManager.SelectedCurrencyProfile != null,
                profile = tariscopeTasksManager.SelectedCurrencyProfile
            });
        }

        [HttpPost]
        public IActionResult LoadCurrencyProfileCode(string code)
        {
            // result tells whether an item was found for code, and item carries it or null.
            var item = tariscopeTasksManager.LoadCurrencyItem(code);

            return Json(new
            {
                result = item != null,
                item = item
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult EditCPCode(bool IsEdit, string oldCode, string newCode = "NEW", string splitter = ".", double factor = 1, string url = "", string sk1 = "", string sk2 = "", string reg = "", string ek = "")
        {
            LogHelper.WriteStatus(User, this, $"Edit currency profile, code: {oldCode}.");
            // IsEdit, oldCode and the item fields go unchanged to EditCurrencyItem. Fields the
            // request omits take the defaults in the signature, for example newCode "NEW",
            // splitter "." and factor 1. The updated selected profile is returned with the result.
            var res = tariscopeTasksManager.EditCurrencyItem(IsEdit, oldCode, newCode, splitter, factor, url, sk1, sk2, reg, ek);

            return Json(new
            {
                result = res,
                profile = tariscopeTasksManager.SelectedCurrencyProfile
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteCPProfile(string name)
        {
            // The profile list is reloaded only after a successful delete, so a failed delete
            // returns the list as it was.
            var result = tariscopeTasksManager.DeleteCurrencyProfile(name);

            if (result)
            {
                LogHelper.WriteStatus(User, this, $"Currency profile - '{name}' removed.");
                tariscopeTasksManager.LoadCurrencyProfiles();
            }

            return Json(new
            {
                result = result,
                profiles = tariscopeTasksManager.CurrencyProfiles
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SaveCPProfile(string name, bool proxy, string server, string login, string password)
        {
            // After saving, the list is reloaded so the returned profiles include the saved name.
            // newName echoes the name exactly as posted.
            tariscopeTasksManager.SaveSelectedProfile(name, proxy, server, login, password);
            tariscopeTasksManager.LoadCurrencyProfiles();

            LogHelper.WriteStatus(User, this, $"Save currency profile - '{name}'.");
            return Json(new
            {
                result = true,
                newName = name,
                profiles = tariscopeTasksManager.CurrencyProfiles
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteCPCode(string code)
        {
            LogHelper.WriteStatus(User, this, $"Delete currency profile, code: {code}'.");
            // The selected profile is returned after the delete so the client receives its current
            // items.
            var res = tariscopeTasksManager.DeleteCurrencyItem(code);

            return Json(new
            {
                result = res,
                profile = tariscopeTasksManager.SelectedCurrencyProfile
            });
        }

        [HttpGet]
        public FileResult ExportProfile(string name)
        {
            // A blank name, or a name whose profile file is missing, returns null instead of a
            // file.
            if (!string.IsNullOrWhiteSpace(name))
            {
                var profilePath = CurrencyConfiguration.GetProfilePath(name);
                if (!System.IO.File.Exists(profilePath)) return null;

                // The whole file is read into memory and sent as the profile name plus ".xml".
                var fileBytes = System.IO.File.ReadAllBytes(profilePath);
                LogHelper.WriteStatus(User, this, $"Export currency profile to {name}.xml.");
                return File(fileBytes, "application/octet-stream", name + ".xml");
            }
            return null;
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public async Task<IActionResult> ImportProfile()
        {
            // Only the first uploaded form file is used.
            var file = Request.Form.Files[0];
            if (file == null) return Json(new { result = false });

            // Path.GetFileName keeps only the file name part of the uploaded name, so the file is
            // always placed directly in ConfigurationFolder.
            var filepath = CurrencyConfiguration.ConfigurationFolder + "\\" + System.IO.Path.GetFileName(file.FileName);
            if (System.IO.File.Exists(filepath))
            {
                // On a name clash the CreateCopy suffix is added once: "rates.xml" becomes "rates"
                // + CreateCopy + ".xml". The extension becomes ".xml" whatever the upload had. If
                // that copy also exists, FileMode.Create overwrites it.
                filepath = System.IO.Path.Combine(CurrencyConfiguration.ConfigurationFolder, System.IO.Path.GetFileNameWithoutExtension(filepath) + Resources.Resource.CreateCopy + ".xml");
            }
            using (var stream = new System.IO.FileStream(filepath, System.IO.FileMode.Create))
            {
                await file.CopyToAsync(stream);
            }

            tariscopeTasksManager.LoadCurrencyProfiles();

            LogHelper.WriteStatus(User, this, $"Import currency profile from {file.FileName}.");
            // result is true when the file exists after writing. newName is the final file name
            // without its extension.
            return Json(new
            {
                result = System.IO.File.Exists(filepath),
                profiles = tariscopeTasksManager.CurrencyProfiles,
                newName = System.IO.Path.GetFileNameWithoutExtension(filepath)
            });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Headers are localized and ForExport is filled before Save, which receives the
                // whole manager together with the chosen format.
                LocalizationForExport();
                tariscopeTasksManager.ForExport = tariscopeTasksManager.LoadTasks();
                var manager = new TariscopeExportFileManager();
                // ManagerExportResult records the reported outcome in ExportSuccess, which is
                // returned as result.
                manager.ExportResult += ManagerExportResult;
                // type shapes the temp file name. "csv" also gets ".txt" appended. Any type other
                // than html, csv or pdf, including "xlsx", is exported as Excel.
                var ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        tariscopeTasksManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        tariscopeTasksManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        tariscopeTasksManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        tariscopeTasksManager.Format = ExportTo.Excel;
                        break;
                }
                await manager.Save(tariscopeTasksManager.Format, tariscopeTasksManager, ExportFilePath);


                LogHelper.WriteStatus(User, this, $"Export tasks to {type}.");
                // The final path is stored in the session and also returned to the client, which
                // must pass it back unchanged to DownloadExport.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new
                {
                    result = ExportSuccess,
                    file = ExportFilePath
                });
            }
            catch (Exception ex)
            {
                // Any exception becomes a JSON failure carrying its message and stack trace. The
                // session is not updated in that case.
                return Json(new
                {
                    result = false,
                    message = ex.Message,
                    stackTrace = ex.StackTrace
                });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_tariscope_tasks")
        {
            // The requested file must equal the path stored by the last Export in this session. It
            // must also lie inside the folder where GetTempFileName puts files of this type.
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                var exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
                if (!IsInsideFolder(file, exportFolder)) return null;

                // The file is read and then deleted, so each export can be downloaded only once.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file)) System.IO.File.Delete(file);
                // The name is filename, an underscore, then year, month, day, hour, minute and
                // second joined without padding or separators (hour 9 and minute 5 give "95"),
                // then "." and type. For csv the stored file ends in .txt, but the download name
                // ends in .csv.
                return File(fileBytes, "application/octet-stream", $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [HttpPost]
        public IActionResult GetPrinterSettings()
        {
            // Returns the reader path, the available printers and the selected printer in one
            // response.
            return Json(new
            {
                success = true,
                path = tariscopeTasksManager.GetPrinterAcroRd32(),
                names = tariscopeTasksManager.GetPrinterList(),
                selected = tariscopeTasksManager.GetSelectedPrinterName()
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SavePrinterSettings(string path, string printer)
        {
            tariscopeTasksManager.SavePrinterSettings(path, printer);
            return Json(new { res = true });
        }

        [NonAction]
        private static bool IsInsideFolder(string path, string folder)
        {
            // The folder is made absolute, trailing separators are trimmed and one separator is
            // appended, and an empty folder means the current directory. With folder "C:\Temp\Exp"
            // the base is "C:\Temp\Exp\", so "C:\Temp\ExpOld\a.txt" fails the prefix test while
            // "C:\Temp\Exp\a.txt" passes.
            var baseFull = Path.TrimEndingDirectorySeparator(Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder)) + Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments before the comparison, and the prefix test
            // ignores letter case.
            return Path.GetFullPath(path).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Only Successful is kept from the event arguments; the sender is not used.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Indices 0 to 14 get the localized export headers, with 14 fixed to "ID". List fills
            // 15 and 16 separately.
            tariscopeTasksManager.ColumnHeaders[0] = Resources.Resource.TableJobsName;
            tariscopeTasksManager.ColumnHeaders[1] = Resources.Resource.TableJobsNext;
            tariscopeTasksManager.ColumnHeaders[2] = Resources.Resource.TableJobsDesc;
            tariscopeTasksManager.ColumnHeaders[3] = Resources.Resource.TableJobsPeriod;
            tariscopeTasksManager.ColumnHeaders[4] = Resources.Resource.TableJobsAction;
            tariscopeTasksManager.ColumnHeaders[5] = Resources.Resource.TableJobsFilter;
            tariscopeTasksManager.ColumnHeaders[6] = Resources.Resource.TableJobsReport;
            tariscopeTasksManager.ColumnHeaders[7] = Resources.Resource.TableJobsLastDate;
            tariscopeTasksManager.ColumnHeaders[8] = Resources.Resource.TableJobsLastResult;
            tariscopeTasksManager.ColumnHeaders[9] = Resources.Resource.TableJobsStatus;
            tariscopeTasksManager.ColumnHeaders[10] = Resources.Resource.TableJobsPath;
            tariscopeTasksManager.ColumnHeaders[11] = Resources.Resource.TableJobsMask;
            tariscopeTasksManager.ColumnHeaders[12] = Resources.Resource.TableJobsSend;
            tariscopeTasksManager.ColumnHeaders[13] = Resources.Resource.TableJobsEmail;
            tariscopeTasksManager.ColumnHeaders[14] = "ID";
        }

        [NonAction]
        private void SaveTask(TariscopeTaskModel model, HttpRequest Request)
        {
            // An action type that matches no case saves nothing and raises no error.
            switch (model.ActionType)
            {
                case TaskActionEnum.Report:
                    tariscopeTasksManager.SaveReportTask(model);
                    break;

                case TaskActionEnum.FullBackup:
                case TaskActionEnum.DifferentialBackup:
                    // The form posts FilterName, FilePath and FileMask more than once, so they are
                    // read by position, overriding what the binder put in the model. Backups take
                    // the second value of each field.
                    model.FilterName = Request.Form["FilterName"][1].ToString();
                    model.FilePath = Request.Form["FilePath"][1].ToString();
                    model.FileMask = Request.Form["FileMask"][1].ToString();
                    tariscopeTasksManager.SaveBackupTask(model);
                    break;
                case TaskActionEnum.BackupCalls:
                    // BackupCalls takes the second FilterName value but the third FilePath and
                    // FileMask values.
                    model.FilterName = Request.Form["FilterName"][1].ToString();
                    model.FilePath = Request.Form["FilePath"][2].ToString();
                    model.FileMask = Request.Form["FileMask"][2].ToString();
                    tariscopeTasksManager.SaveCallArchiveTask(model);
                    break;

                case TaskActionEnum.UpdateCurrency:
                    tariscopeTasksManager.SaveUpdCurrencyTask(model);
                    break;

                case TaskActionEnum.SynchronizeSubscribersAD:
                    tariscopeTasksManager.SaveADSyncTask(model);
                    break;
                case TaskActionEnum.ChargeServices:
                    tariscopeTasksManager.SaveChargerTask(model);
                    break;
                case TaskActionEnum.Execute:
                    tariscopeTasksManager.SaveExecuterTask(model);
                    break;
                case TaskActionEnum.Group:
                    tariscopeTasksManager.SaveGroupTask(model);
                    break;
                case TaskActionEnum.Newsletter:
                    tariscopeTasksManager.SaveNewsletterTask(model);
                    break;
            }
        }
    }
}
