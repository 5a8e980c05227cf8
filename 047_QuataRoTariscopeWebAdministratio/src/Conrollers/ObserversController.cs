/*
 * Serves the administration pages and JSON endpoints for observer profiles: listing, creating,
 * renaming, deleting, editing, importing and exporting them, and starting or stopping their local
 * services. Profile storage and configuration (de)serialisation go through observerManager, while
 * observerServerManager supplies table state, caches, device lists and export data.
 * mainServerStorage reports whether a profile is online under the key "Observer." plus its name,
 * and most changes are applied only while that check says offline. Local services are launched and
 * stopped through kestrelLauncher and registered with ServicesCareHostedService. Two flows share
 * session state: SetDevice feeds GetDevicesTable, and Export feeds DownloadExport.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using Microsoft.Data.SqlClient;
using MySql.Data.MySqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Server = QuataRo.Tariscope.WebAdministration.Server;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Every action passes the menu-access and license filters and the "adminandobservers" policy
    /// unless it opts out, as GetMenu does.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandobservers")]
    public class ObserversController : Controllers.Base.BaseManagementController
    {
        private readonly ObserverServerManager observerServerManager;
        private readonly ObserverManager observerManager;
        private readonly MainServer mainServerStorage;
        private readonly KestrelLauncher kestrelLauncher;
        private readonly ICompositeViewEngine compositeViewEngine;
        private readonly IHttpContextAccessor accessor;
        /// <summary>
        /// Session key under which SetDevice stores the chosen device id for GetDevicesTable.
        /// </summary>
        private const string SELECTED_DEVICE_KEY = "selected_device_for_configure_observer";
        private const string LAST_LOG_SIZE_KEY = "LastLogSize_OBS";
        private const string XML_EXTENSION = ".xml";
        /// <summary>
        /// Session key linking an Export call to the later DownloadExport call; only the most
        /// recent export path per session is kept.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeObserversExportFile";

        /// <summary>
        /// Filled by ManagerExportResult while an export is being saved and returned as the success
        /// flag of Export; it stays null if the export manager never raises its result event.
        /// </summary>
        public object ExportSuccess { get; private set; }

        public ObserversController(ObserverServerManager observerServerManager, MainServer mainServerStorage, ObserverManager observerManager, KestrelLauncher kestrelLauncher, ICompositeViewEngine compositeViewEngine, IHttpContextAccessor accessor)
        {
            this.observerServerManager = observerServerManager;
            this.mainServerStorage = mainServerStorage;
            this.observerManager = observerManager;
            this.kestrelLauncher = kestrelLauncher;
            this.compositeViewEngine = compositeViewEngine;
            this.accessor = accessor;
        }

        /// <summary>
        /// Open to anonymous callers and exempt from the license filter, but it returns menu items
        /// only for the "admin" or "observermanager" roles. Every other caller, and any exception
        /// while loading, gets success true with an empty list, so the menu never fails to render.
        /// </summary>
        [AllowAnonymous]
        [IgnoreLicenseFilter]
        [Route("Observers/GetMenu")]
        [HttpPost]
        public IActionResult GetMenu()
        {
            try
            {
                if (User.IsInRole("admin") || User.IsInRole("observermanager"))
                    return Json(new { success = true, items = observerServerManager.LoadObserversForMenu() });
            }
            catch
            {
            }
            return Json(new { success = true, items = new List<string>() });
        }

        [Route("Observers")]
        public IActionResult Index()
        {
            // Cookies are read first so that column visibility stored in them is applied before
            // the column list is built.
            observerServerManager.ReadCookies(Request, Response);
            ViewBag.columnArray = observerServerManager.GetTableColumns();
            return View();
        }

        [Route("Observers/Load")]
        [HttpGet]
        public IActionResult Load(string Search)
        {
            // Reading cookies first loads the saved sort column and direction that the ViewBag
            // values and Sort below rely on.
            observerServerManager.ReadCookies(Request, Response);
            ViewBag.SortColName = observerServerManager.SortColumnName;
            ViewBag.SortDir = observerServerManager.IsAsc;
            ViewBag.columnArray = observerServerManager.GetTableColumns();
            // The observers known to the main server are converted to table rows, refreshed by
            // Update, filtered by the search text, then sorted; Search and Sort each take the
            // previous step's output, so this order matters.
            var items = observerServerManager.Sort(observerServerManager.Search(observerServerManager.Update(mainServerStorage.GetObservers().ToObserverServerItem()), Search));
            foreach (var item in items)
                item.IsServiceExist = kestrelLauncher.ObserverExist(item.ProfileName);
            return PartialView("ObserversTable", items);
        }

        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // Existing cookies are loaded before writing so the new visibility value is merged
            // with the saved state.
            observerServerManager.ReadCookies(Request, Response);
            observerServerManager.WriteCookie(Response, colName, visible.ToString());
            return Json(new { success = true });
        }

        [Route("Observers/SetSort")]
        public IActionResult SetSort(string colName)
        {
            observerServerManager.ReadCookies(Request, Response);
            // SetSort receives the response so it can persist the new sort choice as a cookie.
            observerServerManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [Route("Observers/Create")]
        [HttpPost]
        public IActionResult Create(string Name)
        {
            // The entry is logged only when creation reports success; the client gets the same
            // flag.
            var success = observerServerManager.CreateObserver(Name);
            if (success)
                LogHelper.WriteStatus(User, this, $"Added a new observer profile named {Name}.");
            return Json(new { success = success });
        }

        [Route("Observers/CreateFor/{ID:int}")]
        [HttpGet]
        public IActionResult CreateFor(int ID)
        {
            // The manager picks the profile name for the given equipment id, and that generated
            // name is what gets logged.
            var Name = observerServerManager.CreateObserver(ID);
            LogHelper.WriteStatus(User, this, $"Added a new observer profile named {Name} for the equipment (id: {ID}).");
            return RedirectToAction("Index");
        }

        [Route("Observers/Delete")]
        [HttpPost]
        public IActionResult Delete(string Name)
        {
            // An observer that is currently online cannot be removed; the response's success flag
            // is false in that case, and nothing is changed.
            var isOnline = mainServerStorage.IsOnline("Observer." + Name);
            if (!isOnline)
            {
                observerManager.DeleteConfiguration(Name);
                // The cache is dropped after deletion so the next listing does not show the
                // removed profile.
                observerServerManager.DropCache();
                LogHelper.WriteStatus(User, this, "Observer (" + Name + ") removed.");
            }
            return Json(new { success = !isOnline });
        }

        [Route("Observers/Rename")]
        [HttpPost]
        public IActionResult Rename(string OldName, string NewName)
        {
            // Renaming is refused while the old name is online. Both flags are returned, so the
            // client can tell an online refusal (isOnline true) from a failed rename (isOnline
            // false, success false).
            var isOnline = mainServerStorage.IsOnline("Observer." + OldName);
            var success = false;
            if (!isOnline)
                success = observerManager.RenameConfiguration(OldName, NewName);
            if (success)
            {
                observerServerManager.DropCache();
                LogHelper.WriteStatus(User, this, $"The observer ({OldName}) ranamed to '{NewName}'.");
            }
            return Json(new { success = success, isOnline = isOnline });
        }

        [Route("Observers/Edit/{ProfileName}")]
        [Route("Observers/Setup/{ProfileName}")]
        [HttpGet]
        public IActionResult Edit(string ProfileName)
        {
            // Loads every data source for the editor's picker. The form is read-only when the
            // profile is online.
            ViewBag.DataSources = observerServerManager.GetAllDataSources();
            ViewBag.ProfileName = ProfileName;
            var config = observerManager.GetConfiguration(ProfileName);
            ViewBag.Editable = !mainServerStorage.IsOnline("Observer." + ProfileName);
            var model = config.ToObserverConfigModel();
            return View("Edit", config.ToObserverConfigModel());
        }

        [Route("Observers/SetDevice/{id}")]
        [HttpPost]
        public IActionResult SetDevice(int id)
        {
            // Remembers the chosen device in the session so a later SelectDevice request can mark
            // it.
            HttpContext.Session.SetInt(SELECTED_DEVICE_KEY, id);
            return Json(new { success = true, device = observerServerManager.GetDeviceInfo(id) });
        }

        [Route("Observers/RequestLog/{Name}")]
        [HttpPost]
        public IActionResult RequestLog(string Name)
        {
            // Asks the remote observer, through the main server, to send its log; the reply is not
            // awaited here, so success only means the request was posted.
            mainServerStorage.PostServiceEvent<int>("Observer." + Name, Server.EventType.GetLog);
            LogHelper.WriteStatus(User, this, $"Request for LOG to remote observer ({Name}).");
            return Json(new { success = true});
        }

        [Route("Observers/RequestStop/{Name}")]
        [HttpPost]
        public IActionResult RequestStop(string Name)
        {
            // Posts a stop request to the remote observer; like RequestLog, success only confirms
            // the event was queued.
            mainServerStorage.PostServiceEvent<int>("Observer." + Name, Server.EventType.StopService);
            LogHelper.WriteStatus(User, this, $"Request for STOP to remote observer ({Name}).");
            return Json(new { success = true, message = Resource.RemoteObserverStopMessage });
        }

        [Route("Observers/SelectDevice")]
        [HttpGet]
        public IActionResult GetDevicesTable(string devices)
        {
            // Uses the device id stored by SetDevice to build the device table.
            var devicesList = observerServerManager.GetDevices(HttpContext.Session.GetInt(SELECTED_DEVICE_KEY));
            return PartialView("DevicesTable", devicesList);
        }

        [Route("Observers/Configuration/{TypeName}/{ProfileName}")]
        [HttpGet]
        public IActionResult LoadConfiguration(string TypeName, string ProfileName)
        {
            // Resolves the settings type from its name; its class name selects the Razor partial
            // under Views/Observers/Configurations.
            var configType = ObserverServerManager.GET_OBSERVER_CONFIG_TYPE(TypeName);
            var path = $"~/Views/Observers/Configurations/{configType.Name}.cshtml";
            var view = compositeViewEngine.GetView("", path, false);
            // NullConfiguration is shown when no matching view exists or when the resolver returns
            // typeof(ObserverServerManager), which this controller treats as having no
            // configuration type. RadiusAccountingSourceSettings is the exception: it always goes
            // on to load its configuration.
            if (!view.Success || configType == typeof(ObserverServerManager))
                if(configType.Name != "RadiusAccountingSourceSettings")
                    return PartialView("~/Views/Observers/Configurations/NullConfiguration.cshtml");
            // Loads the profile's settings as an instance of the resolved type and renders them
            // with the partial found above.
            var configuration = observerManager.GetConfigurationInvoke(configType, ProfileName);
            return PartialView(path, configuration);
        }

        [Route("Observers/CompileConfiguration")]
        [HttpPost]
        public IActionResult CompileConfiguration(string Name)
        {
            var configType = ObserverServerManager.GET_OBSERVER_CONFIG_TYPE(Name);
            // Same check as LoadConfiguration: typeof(ObserverServerManager) means there is no
            // type to compile the form into.
            if (configType == typeof(ObserverServerManager))
                return Json(new { success = false });
            // The posted "model" form field is turned into the settings type and returned as a
            // string for the client to keep.
            var config = observerManager.CompileConfigurationInvoke(configType, Request.Form["model"]).ToString();
            return Json(new { success = true, config = config });
        }

        [Route("Observers/BuildMySQLConnectionString")]
        [HttpPost]
        public IActionResult BuildMySQLConnectionString(string Server, string Database, string UserID, string Password)
        {
            // Null inputs become empty strings so the builder never gets a null value; the
            // resulting connection string is only returned, not opened.
            var builder = new MySqlConnectionStringBuilder
            {
                Server = Server ?? "",
                Database = Database ?? "",
                UserID = UserID ?? "",
                Password = Password ?? ""
            };
            return Json(new { success = true, cnnString = builder.ConnectionString });
        }

        [Route("Observers/ParseMySQLConnectionString")]
        [HttpPost]
        public IActionResult ParseMySQLConnectionString(string CN)
        {
            // A null string is parsed as empty, which leaves every returned field at the builder's
            // default.
            var builder = new MySqlConnectionStringBuilder(CN ?? "");
            return Json(new { success = true, Server = builder.Server, Database = builder.Database, Login = builder.UserID, Password = builder.Password });
        }

        [Route("Observers/ParseConnectionStringPlus")]
        [HttpPost]
        public IActionResult ParseConnectionStringPlus(string CN)
        {
            var builder = new SqlConnectionStringBuilder(CN ?? "");
            // SecurityType is 0 for integrated security and 1 otherwise, the encoding the client
            // uses for its security choice.
            return Json(new { Success = true, DataSource = builder.DataSource, Password = builder.Password, UserID = builder.UserID, SecurityType = builder.IntegratedSecurity ? 0 : 1, InitialCatalog = builder.InitialCatalog});
        }

        [Route("Observers/BuildConnectionStringPlus")]
        [HttpPost]
        public IActionResult BuildConnectionStringPlus(string CN, string DataSource, string InitialCatalog, bool IntegratedSecurity, string UserID, string Password)
        {
            // Starts from the posted connection string so options not on the form are kept, then
            // overrides the form fields. The posted IntegratedSecurity flag is negated, so true
            // yields IntegratedSecurity=false, and MARS is always enabled.
            var builder = new SqlConnectionStringBuilder(CN ?? "")
            {
                DataSource = DataSource ?? "",
                IntegratedSecurity = !IntegratedSecurity,
                UserID = UserID ?? "",
                Password = Password ?? "",
                InitialCatalog = InitialCatalog ?? "",
                MultipleActiveResultSets = true
            };
            var success = false;
            var errorMessage = "";
            // Opens a real connection to test the settings; any exception becomes success false
            // with its message, and the built string is returned in both cases.
            using (var connection = new SqlConnection(builder.ConnectionString))
            {
                try
                {
                    connection.Open();
                    success = connection.State == System.Data.ConnectionState.Open;
                    if (success)
                        connection.Close();
                }
                catch (Exception ex)
                {
                    success = false;
                    errorMessage = ex.Message;
                }
            }
            return Json(new { success = success, error = errorMessage, cnnString = builder.ConnectionString });
        }

        [Route("Observers/Edit/{ProfileName}/")]
        [ValidateAntiForgeryToken]
        [HttpPost]
        public IActionResult Edit(string ProfileName, ObserverConfigModel model)
        {
            // Changes are saved only while the profile is offline; the redirect to Index happens
            // either way, so an online profile's edit is dropped without an error.
            var isOnline = mainServerStorage.IsOnline("Observer." + ProfileName);
            if (!isOnline)
            {
                // The stored configuration is loaded first and the form model is merged into it,
                // so settings not on the form keep their values.
                var obsConfig = observerManager.GetConfiguration(ProfileName);
                obsConfig = model.ToObserverConfiguration(obsConfig);
                // The configuration is encrypted before serialisation, so the stored JSON holds it
                // in encrypted form.
                obsConfig.Encrypt();
                observerManager.UpdateConfiguration(ProfileName, JsonConvert.SerializeObject(obsConfig));
                // The cache is dropped so the table shows the updated configuration.
                observerServerManager.DropCache();
                LogHelper.WriteStatus(User, this, "Configuration for observer (" + ProfileName + ") updated.");
            }
            return RedirectToAction("Index");
        }

        [Route("Observers/Scripts/{ProfileName}")]
        [HttpGet]
        public IActionResult Scripts(string ProfileName)
        {
            ViewBag.ProfileName = ProfileName;
            ViewBag.Actions = MediationActionTypeClass.AvailableActions;
            // As in Edit, scripts can only be changed while the observer is offline.
            ViewBag.Editable = !mainServerStorage.IsOnline("Observer." + ProfileName);
            ViewBag.Scripts = observerServerManager.GetActionScripts();
            return View("Scripts", observerServerManager.GetScriptModelForEdit(observerManager.GetConfiguration(ProfileName)));
        }

        [Authorize(Roles = "admin")]
        [Route("Observers/GetEditor")]
        public IActionResult GetEditor(string path)
        {
            // The file is opened only if its full path lies inside the observer scripts folder and
            // it exists. The editor is picked by the path ending: "cs" gives the C-like editor and
            // "vb" the VB editor. Any other case gets 404.
            if (IsInScriptsFolder(path) && System.IO.File.Exists(path))
            {
                var text = System.IO.File.ReadAllText(path);
                if (path.EndsWith("cs"))
                    return PartialView("~/Views/HotelSystem/Editors/CLikeEditor.cshtml", text);
                if (path.EndsWith("vb"))
                    return PartialView("~/Views/HotelSystem/Editors/VBEditor.cshtml", text);
            }
            return StatusCode(404);
        }

        [Route("Observers/SaveScript")]
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SaveScript(string path, [FromForm] string code)
        {
            // Only paths inside the scripts folder may be written; CreateText creates the file or
            // overwrites it.
            if (!IsInScriptsFolder(path))
                return Json(new { success = false });
            using (StreamWriter outputFile = System.IO.File.CreateText(path))
                outputFile.Write(code);
            LogHelper.WriteStatus(User, this, $"Observer script - '{path}' was editing.");
            return Json(new { success = true });
        }

        [Route("Observers/Scripts/{ProfileName}")]
        [HttpPost]
        public IActionResult Scripts(string ProfileName, ObserverScriptsEditModel model)
        {
            // Scripts are merged into the stored profile, then encrypted and saved, only while the
            // observer is offline; the redirect happens either way.
            var isOnline = mainServerStorage.IsOnline("Observer." + ProfileName);
            if (!isOnline)
            {
                var obsConfig = observerServerManager.UpdateScriptsInObserverProfile(observerManager.GetConfiguration(ProfileName), model);
                obsConfig.Encrypt();
                observerManager.UpdateConfiguration(ProfileName, JsonConvert.SerializeObject(obsConfig));
                LogHelper.WriteStatus(User, this, $"The action updated for observer ({ProfileName}).");
            }
            return RedirectToAction("Index");
        }

        [Route("Observers/ExportProfile/{ProfileName}")]
        [HttpGet]
        public IActionResult ExportProfile(string ProfileName)
        {
            // Exported profiles are encrypted the same way as stored ones and downloaded as
            // "<profile>.json".
            var CFG = observerManager.GetConfiguration(ProfileName);
            CFG.Encrypt();
            LogHelper.WriteStatus(User, this, $"The observer ({ProfileName}) exported to the file.");
            return File(System.Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(CFG)), "application/octet-stream", ProfileName + ".json");
        }

        [Route("Observers/ImportProfile")]
        [HttpPost]
        [RequestFormSizeLimit(valueCountLimit: 1)]
        public IActionResult ImportProfile()
        {
            // Every failure, including a request with no file, yields success false instead of an
            // error.
            try
            {
                var file = Request.Form.Files[0];
                // The profile name comes from the uploaded file name without its extension. A
                // ".xml" extension, checked without regard to case, tells CreateObserver to parse
                // XML rather than JSON. The name it returns is the one actually used, and it may
                // differ from the file name.
                var profileName = Path.GetFileNameWithoutExtension(file.FileName);
                var contents = "";
                using (var input = new StreamReader(file.OpenReadStream()))
                    contents = input.ReadToEnd();
                profileName = observerServerManager.CreateObserver(profileName, contents, Path.GetExtension(file.FileName).ToLower() == XML_EXTENSION);
                LogHelper.WriteStatus(User, this, $"Imported configuration for the observer ({profileName}).");
                return Json(new { success = true, profileName = profileName });
            }
            catch
            {
                return Json(new { success = false });
            }
        }

        [Route("Observers/Run/{Name}")]
        [HttpPost]
        public IActionResult Run(string Name)
        {
            var success = false;
            // Remote observers run elsewhere and cannot be launched from here.
            if (!observerServerManager.IsRemoteObserver(Name))
            {
                // RunObserver returns a command identifier; empty or whitespace means the launch
                // failed. On success the call waits for the service to start before handing it to
                // ServicesCareHostedService.
                var cmd = kestrelLauncher.RunObserver(Name);
                if (!string.IsNullOrWhiteSpace(cmd))
                {
                    kestrelLauncher.WaitForRunning(cmd);
                    ServicesCareHostedService.AddService(cmd);
                    LogHelper.WriteStatus(User, this, $"Try to run the observer: {Name}");
                    success = true;
                }
                else
                {
                    LogHelper.WriteStatus(User, this, $"Unable to run the observer: {Name}");
                }
            }
            else
            {
                LogHelper.WriteStatus(User, this, $"Unable to run the remote observer: {Name}");
            }
            return Json(new { success = success, message = success ? Resource.ServiceLaunchedSuccess : Resource.ServiceLaunchedError });
        }

        [Route("Observers/Stop/{Name}")]
        [HttpPost]
        public IActionResult Stop(string Name)
        {
            var success = false;
            if (!observerServerManager.IsRemoteObserver(Name))
            {
                // Stopping does not wait; the command is simply removed from
                // ServicesCareHostedService when StopObserver returns one.
                var cmd = kestrelLauncher.StopObserver(Name);
                if (!string.IsNullOrWhiteSpace(cmd))
                {
                    ServicesCareHostedService.RemoveService(cmd);
                    LogHelper.WriteStatus(User, this, $"Try to stop the observer: {Name}");
                    success = true;
                }
                else
                {
                    LogHelper.WriteStatus(User, this, $"Unable to stop the observer: {Name}");
                }
            }
            else
            {
                LogHelper.WriteStatus(User, this, $"Unable to stop the remote observer: {Name}");
            }
            return Json(new { success = success, message = success ? Resource.ServiceStoppedSuccess : Resource.ServiceStoppedError });
        }

        [Route("Observers/RunAll")]
        [HttpPost]
        public IActionResult RunAll()
        {
            // Runs each local observer in turn with the same steps as Run, waiting for each to
            // start before the next. The response always reports success, and failures appear only
            // in the log.
            var observerNames = observerServerManager.GetObserverNames();
            foreach (var Name in observerNames)
            {
                if (!observerServerManager.IsRemoteObserver(Name))
                {
                    var cmd = kestrelLauncher.RunObserver(Name);
                    if (!string.IsNullOrWhiteSpace(cmd))
                    {
                        kestrelLauncher.WaitForRunning(cmd);
                        ServicesCareHostedService.AddService(cmd);
                        LogHelper.WriteStatus(User, this, $"Try to run the observer: {Name}");
                    }
                    else
                    {
                        LogHelper.WriteStatus(User, this, $"Unable to run the observer: {Name}");
                    }
                }
            }
            return Json(new { success = true, message = Resource.AllServiceLaunchedSuccess });
        }

        [Route("Observers/StopAll")]
        [HttpPost]
        public IActionResult StopAll()
        {
            // Stops each local observer with the same steps as Stop; remote observers are skipped
            // and the response always reports success.
            var observerNames = observerServerManager.GetObserverNames();
            foreach (var Name in observerNames)
            {
                if (!observerServerManager.IsRemoteObserver(Name))
                {
                    var cmd = kestrelLauncher.StopObserver(Name);
                    if (!string.IsNullOrWhiteSpace(cmd))
                    {
                        ServicesCareHostedService.RemoveService(cmd);
                        LogHelper.WriteStatus(User, this, $"Try to stop the observer: {Name}");
                    }
                    else
                    {
                        LogHelper.WriteStatus(User, this, $"Unable to stop the observer: {Name}");
                    }
                }
            }
            return Json(new { success = true, message = Resource.AllServiceStoppedSuccess });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Column headers are localized before export so the file uses resource texts for
                // its captions.
                LocalizationForExport();
                var exportProcessor = new TariscopeExportFileManager();
                // The handler must be attached before Save, because ExportSuccess is filled only
                // when the result event fires during the save.
                exportProcessor.ExportResult += ManagerExportResult;
                // CSV output gets ".txt" appended to the temp name. That full path is stored in
                // the session and returned, and DownloadExport requires the same value.
                var ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        observerServerManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        observerServerManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        observerServerManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Any type not listed, including "xlsx", is exported as Excel.
                    default:
                        observerServerManager.Format = ExportTo.Excel;
                        break;
                }

                await exportProcessor.Save(observerServerManager.Format, observerServerManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export observers list to {type}.");
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, pathtofile = ExportFilePath });
            }
            catch (Exception e)
            {
                // Exceptions become a JSON reply with success false, the message and the stack
                // trace.
                return Json(new { success = false, result = e.Message, stactTrace = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // The requested path must equal the one saved by the latest Export in this session,
            // and its full form must lie inside the temp export folder; otherwise null is
            // returned.
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                var exportFolder = GetExportFolder(type);
                var fullPath = Path.GetFullPath(file);
                if (!fullPath.StartsWith(exportFolder, OperatingSystem.IsWindows() ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal))
                    return null;
                file = fullPath;
                // The bytes are read into memory before the file is deleted, so each export can be
                // downloaded only once.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // The download name joins year, month, day, hour, minute and second with no
                // separators or padding, followed by the requested type as extension.
                return File(fileBytes, "application/octet-stream", $"Export_observers_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private static string GetExportFolder(string type)
        {
            // Asks for a temp file name of the given type only to learn the folder, and deletes
            // the probe file if it exists. The result always ends with a separator, so "/tmp/obs/"
            // matches "/tmp/obs/a.pdf" but not "/tmp/obs2/a.pdf".
            var probe = TempPathManager.GetTempFileName(type);
            if (System.IO.File.Exists(probe))
                System.IO.File.Delete(probe);
            var folder = Path.GetDirectoryName(Path.GetFullPath(probe)) ?? "";
            return folder.EndsWith(Path.DirectorySeparatorChar) ? folder : folder + Path.DirectorySeparatorChar;
        }

        [NonAction]
        private static bool IsInScriptsFolder(string path)
        {
            // Empty paths are rejected. Both paths are made full before the prefix check, so
            // relative segments such as ".." are resolved first. The comparison ignores case on
            // Windows only.
            if (string.IsNullOrWhiteSpace(path))
                return false;
            var root = Path.GetFullPath(TariscopeSettings.Paths.ObserverScripts);
            // The trailing separator keeps a sibling folder whose name starts with the scripts
            // folder's name from passing the prefix test.
            if (!root.EndsWith(Path.DirectorySeparatorChar))
                root += Path.DirectorySeparatorChar;
            return Path.GetFullPath(path).StartsWith(root, OperatingSystem.IsWindows() ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Records the export manager's outcome so Export can return it after the save
            // completes.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // The twelve export captions are written by position, so ColumnNames must have at
            // least twelve entries in this order: profile, status, uptime, equipment name and
            // type, last CDR, last call, database, data source, real and predicted interval,
            // remote.
            observerServerManager.ColumnNames[0] = Resource.ProfileName;
            observerServerManager.ColumnNames[1] = Resource.ServiceStatus;
            observerServerManager.ColumnNames[2] = Resource.Uptime;
            observerServerManager.ColumnNames[3] = Resource.EquipmentName;
            observerServerManager.ColumnNames[4] = Resource.EquipmentType;
            observerServerManager.ColumnNames[5] = Resource.LastCDR;
            observerServerManager.ColumnNames[6] = Resource.LastCall;
            observerServerManager.ColumnNames[7] = Resource.Database;
            observerServerManager.ColumnNames[8] = Resource.DataSource;
            observerServerManager.ColumnNames[9] = Resource.RealInterval;
            observerServerManager.ColumnNames[10] = Resource.PredictedInterval;
            observerServerManager.ColumnNames[11] = Resource.Remote;
        }

    }
}
