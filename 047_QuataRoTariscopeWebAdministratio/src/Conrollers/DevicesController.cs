/*
 * Serves the device pages of the web administration site: the device list, the device edit page,
 * configuration upload and download, a sample-file preview, number ranges, prefixes, restriction
 * classes, routes and gateways, and export. Each action turns route, query or form values into
 * calls on the injected DevicesManager and returns a view, a partial view or a JSON object, and
 * most writing actions log a status line through LogHelper. Session state links requests: Index
 * and the per-device pages store the current node id that Load, Add and Export later read, Edit
 * stores the device id that the realtime configuration save reads, and upload and export actions
 * store temp file paths or sample content for a follow-up request. Non-admin users are limited per
 * device by a JSON dictionary of device id to flag kept on the user, checked inline or through
 * IsDeviceAllowed.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Infrastructure;
using Microsoft.AspNetCore.Mvc.ViewEngines;
using Newtonsoft.Json;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Every action needs the policy named here. Delete, Add, ResetConnection and
    /// ImportAbonentsFromTCX also require the admin role on top of it, and the service filter
    /// instance is resolved from the dependency injection container.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [Authorize(Policy = "adminandcomp")]
    public class DevicesController : BaseManagementController
    {
        /// <summary>
        /// Injected collaborators. devicesManager does the data work for every action, and Export
        /// also sets its ForExport, Format and ColumnHeaders members before handing the same
        /// instance to the exporter as its data source.
        /// </summary>
        private readonly DevicesManager devicesManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly LicenseService licenseService;
        private readonly ICompositeViewEngine compositeViewEngine;
        private readonly ObserverServerManager observerServerManager;

        /// <summary>
        /// Set only by ManagerExportResult when the exporter raises ExportResult, then read by
        /// Export after the save is awaited. It stays null if the event is not raised in the
        /// request, and the JSON then carries a null Success.
        /// </summary>
        public object ExportSuccess { get; private set; }

        /// <summary>
        /// Session keys. Each value is written by one request and read by a later one, so the order
        /// of requests decides what is read: Load, Add and Export use whichever node id Index or a
        /// per-device page stored last in this session.
        /// </summary>
        const string NODE_ID_KEY = "DevicesNodeIDKey";
        const string DEVICE_ID_KEY = "DevicesPBXIDKey";
        const string SAMPLE_FILE_PATH_KEY = "SampleFileKey";
        const string SAMPLE_CONTENT_KEY = "SampleContentKey";
        const string EXPORT_FILE_PATH_KEY = "DevicesExportFileKey";

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="devicesManager"></param>
        public DevicesController(DevicesManager devicesManager, UserManager<TariscopeUser> userManager, LicenseService licenseService,
            ICompositeViewEngine compositeViewEngine, ObserverServerManager observerServerManager)
        {
            this.devicesManager = devicesManager;
            this.userManager = userManager;
            this.licenseService = licenseService;
            this.compositeViewEngine = compositeViewEngine;
            this.observerServerManager = observerServerManager;
        }

        /// <summary>
        /// Страница настроек устройств
        /// </summary>
        /// <param name="NodeID"></param>
        /// <returns></returns>
        [Route("Devices/{NodeID:int}")]
        public IActionResult Index(int NodeID)
        {
            // The node id goes into session because the table, add and export requests sent from
            // this page carry no node id of their own.
            this.HttpContext.Session.SetInt(NODE_ID_KEY, NodeID);
            ViewBag.NodeID = NodeID;
            return View();
        }

        /// <summary>
        /// Страница редактирования оборудования
        /// </summary>
        /// <param name="DeviceID"></param>
        /// <returns></returns>
        [Route("Devices/Edit/{DeviceID:int}")]
        public async Task<IActionResult> Edit(int DeviceID)
        {
            // Admins skip the per-device check; for everyone else devicesRules is parsed from the
            // user's AllowedDevices JSON, with a null value replaced by an empty string first.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            if (!isAdmin)
            {
                // A rules dictionary of {5: true, 7: false} lets DeviceID 5 through, sends 7 to
                // AccessDenied because its flag is false, and sends 9 there because the key is
                // missing; a null dictionary also denies.
                if (devicesRules == null || !devicesRules.ContainsKey(DeviceID) || devicesRules[DeviceID] == false)
                {
                    return RedirectToAction("AccessDenied", "Account");
                }
            }

            // Lookup lists for the edit form's drop-downs, handed to the view through ViewBag.
            ViewBag.PBXTypes = devicesManager.GetPBXTypes();
            ViewBag.CCodes = devicesManager.CountryCodes();
            ViewBag.Planes = devicesManager.GetRatePlans();
            ViewBag.Rates = devicesManager.GetRates();
            // Stored so the realtime configuration save action further down, which takes no device
            // id, acts on the device last opened here in this session.
            HttpContext.Session.SetInt(DEVICE_ID_KEY, DeviceID);
            // Update is called with an empty list, and only the first entry of its result whose
            // EquipmentId equals this device is used.
            var observerInfo = observerServerManager.Update(new List<ObserverServerItem>()).FirstOrDefault(x => x.EquipmentId == DeviceID);
            // HasObserver is true only when a matching entry was found; with none, Name is an
            // empty string rather than null.
            ViewBag.Observer = new DeviceObserverLinkModel { HasObserver = observerInfo != null, Name = observerInfo?.ProfileName ?? String.Empty };
            ViewBag.DeviceID = DeviceID;
            return View("EditDevice", devicesManager.GetDevice(DeviceID));
        }

        /// <summary>
        /// Сохранить прощадку
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        [HttpPost]
        public async Task<IActionResult> Save(PBX model)
        {
            // The check uses the ID posted inside the model, so it guards whichever device the
            // form claims to save.
            if (!await IsDeviceAllowed(model.ID)) return RedirectToAction("AccessDenied", "Account");
            // The save outcome only decides whether a log line is written; the user is redirected
            // to the node list either way.
            bool result = devicesManager.SavePBX(model);
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("PBX (id: {0}) settings updated.", model.ID));
            // The device is read again after the save to find its node, so the redirect returns to
            // that node's device list.
            int nodeId = devicesManager.GetDevice(model.ID).NodeID;
            return RedirectToAction("Index", "Devices", new { NodeID = nodeId });
        }

        /// <summary>
        /// Загрузить конфигурацию
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        [Route("Devices/Configuration/Upload/{ID:int}")]
        [HttpPost]
        [RequestFormSizeLimit(valueCountLimit: 1)]
        public async Task<IActionResult> UploadConfig(int ID)
        {
            // Non-admins without a true flag for this ID are redirected; note the JSON caller then
            // gets a redirect, not a JSON body.
            if (!await IsDeviceAllowed(ID)) return RedirectToAction("AccessDenied", "Account");
            try
            {
                // Only the first uploaded file is used; a request without files throws here and
                // ends in the catch below with Success false.
                var fileData = Request.Form.Files[0];
                // A random name in the system temp folder keeps concurrent uploads from writing to
                // the same file.
                string filePath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

                // The using block closes the stream before ImportConfiguration opens the path, so
                // all copied bytes are on disk when it reads them.
                using (var stream = new FileStream(filePath, FileMode.Create))
                {
                    await fileData.CopyToAsync(stream);
                }
                devicesManager.ImportConfiguration(ID, filePath);
                LogHelper.WriteStatus(User, this, String.Format("PBX (id: {0}) configuration updated (imported).", ID));
                return Json(new { Success = true });
            }
            catch
            {
                return Json(new { Success = false });
            }
        }

        /// <summary>
        /// Загрузка конфигурации
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        [Route("Devices/Configuration/Download/{ID:int}")]
        [HttpGet]
        public FileResult DownloadConfig(int ID, string Name)
        {
            // The bytes come straight from ExportConfiguration and are sent as a generic binary
            // download.
            var data = devicesManager.ExportConfiguration(ID);
            // Name is used as given; a null Name interpolates as empty and yields a name starting
            // with "_config_". Date and time parts are written without zero padding, so the stamp
            // length varies.
            return File(data, "application/octet-stream", $"{Name}_config_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.xml");
        }

        /// <summary>
        /// Получить доступные опции для площадки
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        [Route("Devices/PBXInfo")]
        [HttpPost]
        public IActionResult GetPBXInfo(string Name)
        {
            // Four capability flags for the parser type named by Name, all answered by static
            // DevicesManager methods.
            var supportRoutes = DevicesManager.IsSupportRoutes(Name);
            var supportGateways = DevicesManager.IsSupportGateways(Name);
            var supportConfig = DevicesManager.IsSupportConfig(Name);
            var supportRealtime = DevicesManager.IsSupportRealtime(Name);
            // Names containing this marker report realtime as unsupported whatever
            // IsSupportRealtime returned.
            if (Name.Contains("3CX"))
                supportRealtime = false;
            // When routes and gateways are both supported or both unsupported the client gets
            // Parser2 false and no realtime field.
            if ((!supportRoutes && !supportGateways) || (supportRoutes && supportGateways))
            {
                return Json(new { Success = true, Parser2 = false, config = supportConfig });
            }
            // Reached only when exactly one of the two flags is true. Example: routes true,
            // gateways false skips the first inner branch and returns Parser2 true with the
            // gateways alert; the reverse returns the routes alert. Both carry config and
            // realtime.
            if ((supportRoutes && supportGateways) == false)
            {
                if (supportRoutes == false)
                {
                    return Json(new { Success = true, Parser2 = true, alert = Resource.RoutesDontSupport, config = supportConfig, realtime = supportRealtime });
                }
                if (supportGateways == false)
                {
                    return Json(new { Success = true, Parser2 = true, alert = Resource.GatewaysDontSupport, config = supportConfig, realtime = supportRealtime });
                }
            }
            return Json(new { Success = true, Parser2 = false, config = supportConfig, realtime = supportRealtime });
        }

        /// <summary>
        /// Загрузка примера формата файлов
        /// </summary>
        /// <returns></returns>
        [Route("Devices/Upload")]
        [HttpPost]
        [RequestFormSizeLimit(valueCountLimit: 1)]
        public async Task<IActionResult> Upload()
        {
            // First step of the sample preview: Upload stores the file, FileformatSample parses
            // it, GetFileformatSample renders the result.
            try
            {
                // Only the first file counts; none at all throws and is answered with Success
                // false by the catch.
                var file = Request.Form.Files[0];
                string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                using (var stream = new FileStream(path, FileMode.Create))
                {
                    await file.CopyToAsync(stream);
                }
                // Only the path goes into session; the file stays in the temp folder for
                // FileformatSample to read.
                HttpContext.Session.SetStringV(SAMPLE_FILE_PATH_KEY, path);
                return Json(new { Success = true });
            }
            catch
            {
                return Json(new { Success = false });
            }
        }

        /// <summary>
        /// Получение примера данных
        /// </summary>
        /// <returns></returns>
        [Route("Devices/FileformatSample")]
        [HttpPost]
        public IActionResult FileformatSample()
        {

            // Reads the path stored by Upload and the parser settings posted as "model"; calling
            // this before Upload passes whatever the session returns for a missing key.
            var sampleData = devicesManager.GetSampleDataInvoke(HttpContext.Session.GetStringV(SAMPLE_FILE_PATH_KEY), Request.Form["model"]);
            // The parsed rows are kept in session as JSON so the following GET can render them
            // without parsing the file again.
            HttpContext.Session.SetStringV(SAMPLE_CONTENT_KEY, JsonConvert.SerializeObject(sampleData));
            return Json(new { Success = true });
        }

        /// <summary>
        /// Получить сохраненные данные о примере загруженного файла
        /// </summary>
        /// <returns></returns>
        [Route("Devices/GetFileformatSample")]
        [HttpGet]
        public IActionResult GetFileformatSample()
        {
            // The stored JSON must have the shape of a list of rows of strings, which is what
            // FileformatSample serialized; the rows go to the table partial as its model.
            var sampleData = JsonConvert.DeserializeObject<List<List<string>>>(HttpContext.Session.GetStringV(SAMPLE_CONTENT_KEY));
            return PartialView("~/Views/Devices/Tables/FileFormatSampleTable.cshtml", sampleData);
        }

        /// <summary>
        /// Always answers with an empty profile; no manager call is made.
        /// </summary>
        [Route("Devices/TsProfile")]
        [HttpPost]
        public IActionResult GetTsProfile()
        {
            return Json(new { Success = true, Profile = string.Empty });
        }

        /// <summary>
        /// Duration, Cost and Balance come from the route, where the constraints reject non-numeric
        /// segments before the action runs; Pattern and Limiting bind from the request.
        /// </summary>
        [Route("Devices/SaveTsProfile/{Duration:int}/{Cost:decimal}/{Balance:decimal}")]
        [HttpPost]
        public IActionResult SetTsProfile(int Duration, decimal Cost, decimal Balance, string Pattern, bool Limiting)
        {
            // The values go to SaveTsProfile without any device id, and the log line follows
            // unconditionally.
            devicesManager.SaveTsProfile(Duration, Cost, Balance, Pattern, Limiting);
            LogHelper.WriteStatus(User, this, "TS Profile for realtime calls was updating.");
            return Json(new { Success = true });
        }

        /// <summary>
        /// The log line is written before the test runs.
        /// </summary>
        [Route("Devices/3CX/Test3CXConnection")]
        [HttpPost]
        public IActionResult Test3CXConnection(string BaseURL, int Port, string Login, string Password)
        {
            LogHelper.WriteStatus(User, this, "Start test connection with the 3CX Phone system.");
            // Success is always true; the result of the test itself travels in the Connection
            // field, and the credentials are passed through as received.
            return Json(new
            {
                Success = true,
                Connection = TCXConnectionFactory.TestConnection(BaseURL, Port, Login, Password)
            });
        }

        /// <summary>
        /// Chooses a configuration partial view from the parser type that matches Name.
        /// </summary>
        [Route("Devices/Configuration/{ID:int}")]
        [HttpGet]
        public IActionResult LoadConfiguration(int ID, string Name)
        {
            // GET_PBX_CONFIG_TYPE returns the config type for the name; typeof(DevicesManager) is
            // used as the value meaning no configuration, as the checks here and in
            // SaveConfiguration show.
            Type parserConfig = DevicesManager.GET_PBX_CONFIG_TYPE(Name);
            // The view path is built from the type's name: a type named FooConfig maps to
            // ~/Views/Devices/Configurations/FooConfig.cshtml.
            var configurationView = "~/Views/Devices/Configurations/" + parserConfig.Name + ".cshtml";
            // GetView with isMainPage false only looks the view up; Success tells whether a view
            // exists at that path.
            ViewEngineResult result = this.compositeViewEngine.GetView(executingFilePath: "", viewPath: configurationView, isMainPage: false);

            // A missing view or the no-configuration marker both fall back to the
            // NullConfiguration partial.
            if (!result.Success || parserConfig == typeof(DevicesManager))
            {
                return PartialView("~/Views/Devices/Configurations/NullConfiguration.cshtml");
            }
            else
            {
                // The parser name goes to the view through ViewBag, and GetConfigurationInvoke
                // builds the model for this device and config type.
                ViewBag.ParserName = Name;
                var viewModel = this.devicesManager.GetConfigurationInvoke(ID, parserConfig, Name);
                return PartialView(configurationView, viewModel);
            }
        }

        // The per-device rule of the device pages: an admin, or a user whose allowed devices hold this one.
        private async Task<bool> IsDeviceAllowed(int DeviceID)
        {
            // Same rule as the inline checks in Edit and the page actions, returning true early
            // for admins without parsing any rules.
            TariscopeUser user = await userManager.GetUserAsync(User);
            if (await userManager.IsInRoleAsync(user, "admin")) return true;
            Dictionary<Int32, Boolean> devicesRules = JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "");
            // Missing rules, a missing key or a false flag all give false; only a stored true
            // admits the user.
            return devicesRules != null && devicesRules.ContainsKey(DeviceID) && devicesRules[DeviceID];
        }

        [Route("Devices/SaveConfiguration/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> SaveConfiguration(int ID, string Name)
        {
            // The device check runs before anything is read from the form.
            if (!await IsDeviceAllowed(ID)) return RedirectToAction("AccessDenied", "Account");
            // For the no-configuration marker type the action answers Success false and saves
            // nothing.
            Type parser = DevicesManager.GET_PBX_CONFIG_TYPE(Name);
            if (parser == typeof(DevicesManager))
            {
                return Json(new { Success = false });
            }
            // The configuration arrives as one JSON string in the "model" field and is handed with
            // the parser type to SaveConfigurationInvoke.
            var json = this.Request.Form["model"];
            devicesManager.SaveConfigurationInvoke(ID, json, parser);
            LogHelper.WriteStatus(User, this, String.Format("PBX (id: {0}) configuration updated.", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/3CXConfiguration/")]
        [HttpPost]
        public IActionResult Get3CXConfiguration()
        {
            // Success here reports only whether the service checked by IsInstalledRCXService is
            // installed; Profile is always empty.
            bool installed = devicesManager.IsInstalledRCXService();
            return Json(new { Success = installed, Profile = string.Empty });
        }

        [Route("Devices/Save3CXConfiguration/")]
        [HttpPost]
        public IActionResult Set3CXConfiguration(bool Monitor, bool AutoCreate, bool Update, bool DropInternal, bool DropUnknown)
        {
            // The device id comes from session, stored there by Edit, so this call belongs after
            // the edit page was opened in the same session.
            var device = HttpContext.Session.GetInt(DEVICE_ID_KEY);
            // All five flags are passed through unchanged, in the order Monitor, AutoCreate,
            // Update, DropInternal, DropUnknown.
            devicesManager.Set3CXRealtimeConfiguration(device, Monitor, AutoCreate, Update, DropInternal, DropUnknown);
            LogHelper.WriteStatus(User, this, $"3CX configuration for PBX (id: {device}) was updating.");
            return Json(new { Success = true });
        }

        /// <summary>
        /// Загрузить оборудования
        /// </summary>
        /// <returns></returns>
        [Route("Devices/Load")]
        [HttpGet]
        public async Task<IActionResult> Load(string Search)
        {
            // devicesRules stays null for admins; Load receives isAdmin together with it to decide
            // which devices to list.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            // The node comes from session, set by Index or by one of the per-device pages.
            int NodeID = HttpContext.Session.GetInt(NODE_ID_KEY);

            // ReadCookies must run before SortColumnName and IsAsc are read and before Sort is
            // called, since both use the sort state it loads from the request.
            devicesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = devicesManager.SortColumnName;
            ViewBag.SortDir = devicesManager.IsAsc;
            // The filtered list for the node and search text is loaded first and then ordered by
            // the sort state read above.
            return PartialView("~/Views/Devices/Tables/DevicesTable.cshtml", devicesManager.Sort(devicesManager.Load(NodeID, Search, isAdmin, devicesRules)));
        }

        [Route("Devices/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The stored sort state is read first so SetSort changes it from the current column
            // and direction; the result is written through Response for later Load requests.
            devicesManager.ReadCookies(Request, Response);
            devicesManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        /// <summary>
        /// Удалить площадку
        /// </summary>
        /// <returns></returns>
        [Authorize(Roles = "admin")]
        [Route("Devices/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            // The manager's result is returned as Success, and the log line is written only when
            // it is true.
            bool result = devicesManager.DeleteDevice(ID);
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("PBX (id: {0}) was removing.", ID));
            return Json(new { Success = result });
        }

        /// <summary>
        /// Добавить новый аппарат
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        [Authorize(Roles = "admin")]
        [Route("Devices/Add")]
        [HttpPost]
        public IActionResult Add(string Name)
        {
            // The new device is added to the node stored in session by the last node or device
            // page opened.
            int nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
            int ID = devicesManager.AddDevice(nodeID, Name);
            // Any ID above zero counts as created; zero or a negative value is reported as
            // failure, and the ID is returned for the client to use.
            bool result = ID > 0;
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("Added a new PBX (id: {0}).", ID));
            return Json(new { Success = result, ID = ID });
        }

        /// <summary>
        /// Сброс соединения с 3CX
        /// можно использовать для соединения
        /// с любым устройством
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        [Authorize(Roles = "admin")]
        [Route("Devices/ResetConnection/{ID:int}")]
        [HttpPost]
        public IActionResult ResetConnection(int ID)
        {
            // Both calls are static, so they act on data shared beyond this request: the
            // connection data for ID is reset first, then the workers are loaded again.
            ConnectionCollector.ResetData(ID);
            LogHelper.WriteStatus(User, this, $"Connection for 3CX reset. PBX ID: {ID}");
            LogHelper.WriteStatus(User, this, $"Reset workers.");
            TCXBackgroundWorkersHostedService.LoadWorkers();
            return Json(new { Success = true });
        }

        /// <summary>
        /// Получить страцу с планом номеров и адресов для выбранного устройства
        /// </summary>
        /// <param name="DeviceID"></param>
        /// <returns></returns>
        [Route("Devices/DNPlans/{DeviceID:int}")]
        [HttpGet]
        public async Task<IActionResult> DNPlans(int DeviceID)
        {
            // Same per-device check as Edit, done inline.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            if (!isAdmin)
            {
                if (devicesRules == null || !devicesRules.ContainsKey(DeviceID) || devicesRules[DeviceID] == false)
                {
                    return RedirectToAction("AccessDenied", "Account");
                }
            }
            // The device's own node replaces the one in session, so node-based actions that follow
            // work on this device's node.
            int nodeID = devicesManager.GetNodeID(DeviceID);
            HttpContext.Session.SetInt(NODE_ID_KEY, nodeID);
            ViewBag.NodeID = nodeID;
            ViewBag.DeviceID = DeviceID;
            // The three localized labels are passed in this order and become the range type list
            // used by the page.
            ViewBag.Types = devicesManager.GetDNRangeTypes(
                Resource.PhoneNumbers,
                Resource.IPv4Addresses,
                Resource.IPv6Addresses
                );
            return View("DNPlans");
        }

        [Route("Devices/DNPlans/Load/{ID:int}")]
        [HttpGet]
        public IActionResult DNPlansLoad(int ID)
        {
            // The table partial needs the same type labels, so they are rebuilt for each load.
            ViewBag.Types = devicesManager.GetDNRangeTypes(
                Resource.PhoneNumbers,
                Resource.IPv4Addresses,
                Resource.IPv6Addresses
                );
            return PartialView("~/Views/Devices/Tables/DNPlansTable.cshtml", devicesManager.GetDNRanges(ID));
        }

        [Route("Devices/DNPlans/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult DNPlansDelete(int ID)
        {
            // Success is always true and the log line is written whatever DeleteDNRange did.
            devicesManager.DeleteDNRange(ID);
            LogHelper.WriteStatus(User, this, String.Format("DN Range (id: {0}) was deleting.", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/DNPlans/Add/{DeviceID:int}/{Type:int}")]
        [HttpPost]
        public async Task<IActionResult> DNPlansAdd(int DeviceID, int Type, string Name, string From, string To)
        {
            // The device check uses the DeviceID from the route; the returned range ID is only
            // logged, and Success is always true.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            int ID = devicesManager.AddDNRange(DeviceID, Type, Name, From, To);
            LogHelper.WriteStatus(User, this, String.Format("Added a new DN Range (id: {0}).", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/DNPlans/Get/{ID:int}")]
        [HttpPost]
        public IActionResult DNPlansGet(int ID)
        {
            // Returns whatever GetDNRange yields for ID inside the JSON, with Success always true.
            return Json(new { Success = true, DNRange = devicesManager.GetDNRange(ID) });
        }

        [Route("Devices/DNPlans/Edit/{ID:int}/{DeviceID:int}/{Type:int}")]
        [HttpPost]
        public async Task<IActionResult> DNPlansEdit(int ID, int DeviceID, int Type, string Name, string From, string To)
        {
            // The check uses the route's DeviceID, and the edit result decides both Success and
            // whether a log line is written.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            bool result = devicesManager.EditDNRange(ID, DeviceID, Type, Name, From, To);
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("DN Range (id: {0}) was editing.", ID));
            return Json(new { Success = result });
        }

        /// <summary>
        /// Получить страницу с префиксами для выбранного устройства
        /// </summary>
        /// <param name="DeviceID"></param>
        /// <returns></returns>
        [Route("Devices/Prefixes/{DeviceID:int}")]
        [HttpGet]
        public async Task<IActionResult> Prefixes(int DeviceID)
        {
            // Same per-device check as Edit, done inline.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            if (!isAdmin)
            {
                if (devicesRules == null || !devicesRules.ContainsKey(DeviceID) || devicesRules[DeviceID] == false)
                {
                    return RedirectToAction("AccessDenied", "Account");
                }
            }
            // As in DNPlans, the device's node becomes the session node for the following
            // requests.
            int nodeID = devicesManager.GetNodeID(DeviceID);
            HttpContext.Session.SetInt(NODE_ID_KEY, nodeID);
            ViewBag.NodeID = nodeID;
            ViewBag.DeviceID = DeviceID;
            // The provider list is built with the localized CallType_NV label passed in.
            ViewBag.Providers = devicesManager.GetProviders(Resource.CallType_NV);
            return View("Prefixes");
        }

        [Route("Devices/Prefixes/Load/{ID:int}")]
        [HttpGet]
        public IActionResult PrefixesLoad(int ID)
        {
            // The table partial gets the same provider list as the page.
            ViewBag.Providers = devicesManager.GetProviders(Resource.CallType_NV);
            return PartialView("~/Views/Devices/Tables/PrefixesTable.cshtml", devicesManager.GetPrefixes(ID));
        }

        [Route("Devices/Prefixes/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult PrefixesDelete(int ID)
        {
            // Success is always true and the deletion is logged unconditionally.
            devicesManager.DeletePrefix(ID);
            LogHelper.WriteStatus(User, this, String.Format("Prefix (id: {0}) was deleting.", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/Prefixes/Add/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> PrefixesAdd(int ID)
        {
            // The device check uses the route ID, so here ID is the device the prefix is added to.
            if (!await IsDeviceAllowed(ID)) return RedirectToAction("AccessDenied", "Account");
            DateTime? From = null;
            DateTime? To = null;
            Int32? Lenght = null;

            // Boolean.Parse accepts only "true" or "false" in any case; a missing or other value
            // throws, and this action has no catch.
            var fromchecked = Boolean.Parse(Request.Form["fromenabled"]);
            var tochecked = Boolean.Parse(Request.Form["toenabled"]);
            var lenghtchecked = Boolean.Parse(Request.Form["lenghtenabled"]);

            // Optional values are parsed only when their enabled flag is set, otherwise they stay
            // null. Example: fromenabled true and toenabled false parse from and leave To null.
            if (fromchecked)
                From = DateTime.Parse(Request.Form["from"]);
            if (tochecked)
                To = DateTime.Parse(Request.Form["to"]);
            var save = Boolean.Parse(Request.Form["save"]);
            var ismask = Boolean.Parse(Request.Form["ismask"]);
            var name = Request.Form["name"];
            var code = Request.Form["code"];
            var replace = Request.Form["replace"];
            // Provider and direction are always required and parsed as integers; a missing value
            // throws.
            var provider = Int32.Parse(Request.Form["provider"]);
            var direction = Int32.Parse(Request.Form["direction"]);
            if (lenghtchecked)
                Lenght = Int32.Parse(Request.Form["lenght"]);

            // The returned ID is only logged; Success is always true.
            int prefixID = devicesManager.AddPrefix(ID, name, code, replace, provider, direction, save, ismask, From, To, Lenght);
            LogHelper.WriteStatus(User, this, String.Format("Added a new prefix (id: {0}).", prefixID));
            return Json(new { Success = true });
        }

        [Route("Devices/Prefixes/Edit/{ID:int}")]
        [HttpPost]
        public IActionResult PrefixesEdit(int ID)
        {
            // Here ID is the prefix being edited; the form is read exactly as in PrefixesAdd, with
            // the same parse rules and exceptions.
            DateTime? From = null;
            DateTime? To = null;
            Int32? Lenght = null;

            var fromchecked = Boolean.Parse(Request.Form["fromenabled"]);
            var tochecked = Boolean.Parse(Request.Form["toenabled"]);
            var lenghtchecked = Boolean.Parse(Request.Form["lenghtenabled"]);

            if (fromchecked)
                From = DateTime.Parse(Request.Form["from"]);
            if (tochecked)
                To = DateTime.Parse(Request.Form["to"]);
            var save = Boolean.Parse(Request.Form["save"]);
            var ismask = Boolean.Parse(Request.Form["ismask"]);
            var name = Request.Form["name"];
            var code = Request.Form["code"];
            var replace = Request.Form["replace"];
            var provider = Int32.Parse(Request.Form["provider"]);
            var direction = Int32.Parse(Request.Form["direction"]);
            if (lenghtchecked)
                Lenght = Int32.Parse(Request.Form["lenght"]);

            // EditPrefix's result decides Success and whether a log line is written.
            bool result = devicesManager.EditPrefix(ID, name, code, replace, provider, direction, save, ismask, From, To, Lenght);
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("Prefix (id: {0}) was editing.", ID));
            return Json(new { Success = result });
        }

        [Route("Devices/Prefixes/Get/{ID:int}")]
        [HttpPost]
        public IActionResult PrefixesGet(int ID)
        {
            // Returns GetPrefix's value for ID with Success always true.
            return Json(new { Success = true, Prefix = devicesManager.GetPrefix(ID) });
        }

        [Route("Devices/RestrictionClasses/{DeviceID:int}")]
        [HttpGet]
        public async Task<IActionResult> RestrictionClasses(int DeviceID)
        {
            // Same per-device check as Edit, done inline.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            if (!isAdmin)
            {
                if (devicesRules == null || !devicesRules.ContainsKey(DeviceID) || devicesRules[DeviceID] == false)
                {
                    return RedirectToAction("AccessDenied", "Account");
                }
            }
            // As in DNPlans, the device's node becomes the session node.
            int nodeID = devicesManager.GetNodeID(DeviceID);
            HttpContext.Session.SetInt(NODE_ID_KEY, nodeID);
            ViewBag.NodeID = nodeID;
            ViewBag.DeviceID = DeviceID;
            // The category list is built with the localized AllCategories label passed in.
            ViewBag.Categories = devicesManager.GetCategories(Resource.AllCategories);
            return View("RestrictionClasses");
        }

        [Route("Devices/RestrictionClasses/Load/{ID:int}")]
        [HttpGet]
        public IActionResult RestrictionClassesLoad(int ID)
        {
            // The same category list is built again and passed into GetRestrictClasses for the
            // table.
            return PartialView("~/Views/Devices/Tables/RestrictionClassesTable.cshtml", devicesManager.GetRestrictClasses(ID, devicesManager.GetCategories(Resource.AllCategories)));
        }

        [Route("Devices/RestrictionClasses/Group/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult RestrictionClassesDeleteGroup(int ID)
        {
            // Success is always true and the deletion is logged unconditionally.
            devicesManager.DeleteRestrictionGroup(ID);
            LogHelper.WriteStatus(User, this, String.Format("Restriction group (id: {0}) was deleting.", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/RestrictionClasses/Class/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult RestrictionClassesDeleteClass(int ID)
        {
            // Success is always true and the deletion is logged unconditionally.
            devicesManager.DeleteRestrictionClass(ID);
            LogHelper.WriteStatus(User, this, String.Format("Restriction class (id: {0}) was deleting.", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/RestrictionClasses/Group/Add/")]
        [HttpPost]
        public IActionResult RestrictionClassesAddGroup(string Name)
        {
            // Groups take no device id; the returned value is only logged and Success is always
            // true.
            var result = devicesManager.AddRestrictionGroup(Name);
            LogHelper.WriteStatus(User, this, String.Format("Added a new restriction group (id: {0}).", result));
            return Json(new { Success = true });
        }

        [Route("Devices/RestrictionClasses/Class/Add/{DeviceID:int}/{GroupID:int}")]
        [HttpPost]
        public async Task<IActionResult> RestrictionClassesAddClass(int DeviceID, int GroupID, string Name, string Class)
        {
            // The check uses the route's DeviceID; the class is created under GroupID and its ID
            // is only logged.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            var result = devicesManager.AddRestricitonClass(DeviceID, GroupID, Name, Class);
            LogHelper.WriteStatus(User, this, String.Format("Added a new restriction class (id: {0}).", result));
            return Json(new { Success = true });
        }

        [Route("Devices/RestrictionClasses/Group/Edit/{ID:int}")]
        [HttpPost]
        public IActionResult RestrictionClassesEditGroup(int ID, string Name)
        {
            // Success reflects the manager's result, but the log line is written either way.
            bool result = devicesManager.EditRestrictionGroup(ID, Name);
            LogHelper.WriteStatus(User, this, String.Format("Restriction group (id: {0}) was editing.", ID));
            return Json(new { Success = result });
        }

        [Route("Devices/RestrictionClasses/Class/Edit/{DeviceID:int}/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> RestrictionClassesEditClass(int DeviceID, int ID, string Name, string Class)
        {
            // The check uses the route's DeviceID; as with groups, the log line does not depend on
            // the result.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            bool result = devicesManager.EditRestrictionClass(DeviceID, ID, Name, Class);
            LogHelper.WriteStatus(User, this, String.Format("Restriction class (id: {0}) was editing.", ID));
            return Json(new { Success = result });
        }

        [Route("Devices/RestrictionClasses/Class/GetCategories/{DeviceID:int}/{ID:int}")]
        [HttpPost]
        public IActionResult RestrictionClassesGetCategories(int DeviceID, int ID)
        {
            // Returns the categories of class ID on device DeviceID with Success always true.
            return Json(new { Success = true, Categories = devicesManager.GetCategoriesForClass(DeviceID, ID) });
        }

        [Route("Devices/RestrictionClasses/Class/SetCategories/{DeviceID:int}/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> RestrictionClassesSetCategories(int DeviceID, int ID, string Categories)
        {
            // Categories is passed on as the raw posted string.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            devicesManager.SaveCategoriesForClass(DeviceID, ID, Categories);
            LogHelper.WriteStatus(User, this, String.Format("Categories for restriction class (id: {0}) was updating.", ID));
            return Json(new { Success = true });
        }

        /// <summary>
        /// Получить страница маршрутов/шлюзов для выбранного устройства
        /// </summary>
        /// <param name="DeviceID"></param>
        /// <returns></returns>
        [Route("Devices/RoutesGateways/{DeviceID:int}")]
        [HttpGet]
        public async Task<IActionResult> RoutesGateways(int DeviceID)
        {
            // Same per-device check as Edit, done inline.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            if (!isAdmin)
            {
                if (devicesRules == null || !devicesRules.ContainsKey(DeviceID) || devicesRules[DeviceID] == false)
                {
                    return RedirectToAction("AccessDenied", "Account");
                }
            }
            // As in DNPlans, the device's node becomes the session node and also selects the
            // virtual abonents listed on the page.
            int nodeID = devicesManager.GetNodeID(DeviceID);
            HttpContext.Session.SetInt(NODE_ID_KEY, nodeID);
            ViewBag.NodeID = nodeID;
            ViewBag.DeviceID = DeviceID;
            var devicesData = devicesManager.GetRoutesAndGateways(DeviceID);
            ViewBag.Providers = devicesManager.GetProviders(null);
            ViewBag.VirtualAB = devicesManager.GetVirtualAbonents(nodeID);
            ViewBag.Currency = devicesManager.GetMainCurrency();
            // The device list uses the same admin flag and rules, drops the current device, and is
            // keyed by device id.
            ViewBag.Devices = devicesManager.LoadAllDevices(isAdmin, devicesRules).Where(x => x.Key != DeviceID).ToDictionary(x => x.Key, y => y.Value);
            // The license restriction flag is awaited and passed to the view.
            ViewBag.Restrict = await licenseService.IsRestrict();
            return View("RoutesGateways");
        }

        [Route("Devices/RoutesGateways/Load/{ID:int}")]
        [HttpGet]
        public async Task<IActionResult> RoutesGatewaysLoad(int ID)
        {
            // The table partial repeats the page's rule lookup so its device list is filtered the
            // same way.
            TariscopeUser user = await userManager.GetUserAsync(User);
            Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
            ViewBag.Providers = devicesManager.GetProviders(null);
            // The device list without this one is keyed by device id, as on the page.
            ViewBag.PBXs = devicesManager.LoadAllDevices(isAdmin, devicesRules).Where(x => x.Key != ID).ToDictionary(x => x.Key, y => y.Value);
            return PartialView("~/Views/Devices/Tables/RoutesGatewaysTable.cshtml", devicesManager.GetRoutesAndGateways(ID));
        }

        [Route("Devices/RoutesGateways/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult RoutesGatewaysDelete(int ID)
        {
            // DeleteRoute's result decides Success and the log line.
            bool result = devicesManager.DeleteRoute(ID);
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("Route (id: {0}) was deleting.", ID));
            return Json(new { Success = result });
        }

        [Route("Devices/RoutesGateways/Search/{DeviceID:int}")]
        [HttpPost]
        public async Task<IActionResult> RoutesGatewaysSearch(int DeviceID)
        {
            // DetectRoutes runs for the checked device; Success is always true.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            devicesManager.DetectRoutes(DeviceID);
            LogHelper.WriteStatus(User, this, String.Format("Routes and gateways for PBX (id: {0}) updated.", DeviceID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/Route/Add/{DeviceID:int}/{Provider1:int}/{Provider2:int}")]
        [HttpPost]
        public async Task<IActionResult> RoutesGatewaysAddRoute(int DeviceID, int Provider1, int Provider2, int Route, string AccessCode, string Description)
        {
            // Route is an integer here, and the manager takes it before the two providers, unlike
            // the route template's order.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            int ID = devicesManager.AddRoute(DeviceID, Route, Provider1, Provider2, AccessCode, Description);
            LogHelper.WriteStatus(User, this, String.Format("Added a new route (id: {0}).", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/Trunk/Add/{RouteID:int}/{DeviceID:int}/{Provider1:int}/{Provider2:int}")]
        [HttpPost]
        public async Task<IActionResult> RoutesGatewaysAddTrunk(int RouteID, int DeviceID, int Provider1, int Provider2, int Route, string AccessCode, string Description)
        {
            // The trunk is added under RouteID for the checked device; its new ID is only logged.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            int ID = devicesManager.AddTrunk(DeviceID, RouteID, Route, Provider1, Provider2, AccessCode, Description);
            LogHelper.WriteStatus(User, this, String.Format("Added a new trunk (id: {0}).", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/Gateway/Add/{DeviceID:int}/{Provider1:int}/{Provider2:int}")]
        [HttpPost]
        public async Task<IActionResult> RoutesGatewaysAddGateway(int DeviceID, int Provider1, int Provider2, string Route, string AccessCode, string Description)
        {
            // For gateways Route is a string, unlike the integer used for routes and trunks.
            if (!await IsDeviceAllowed(DeviceID)) return RedirectToAction("AccessDenied", "Account");
            int ID = devicesManager.AddGateway(DeviceID, Route, Provider1, Provider2, AccessCode, Description);
            LogHelper.WriteStatus(User, this, String.Format("Added a new gateway (id: {0}).", ID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/Get/{ID:int}")]
        [HttpPost]
        public IActionResult RoutesGatewaysGet(int ID)
        {
            // Returns GetRoute's value for ID with Success always true.
            return Json(new { Success = true, Route = devicesManager.GetRoute(ID) });
        }

        [Route("Devices/RoutesGateways/Edit/{RouteID:int}/{Provider1:int}/{Provider2:int}")]
        [HttpPost]
        public IActionResult RoutesGatewaysEditRoute(int RouteID, int Provider1, int Provider2, string Route, string AccessCode, string Description)
        {
            // Null text fields become empty strings before the call. The result only decides the
            // log line; Success is always true.
            bool result = devicesManager.EditRoute(RouteID, Route ?? "", Provider1, Provider2, AccessCode ?? "", Description ?? "");
            if (result)
                LogHelper.WriteStatus(User, this, String.Format("Route (id: {0}) was editing.", RouteID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/SaveTariffication/{RouteID:int}/{AbonentID:int}")]
        [HttpPost]
        public IActionResult RoutesGatewaysEditTariffication(int RouteID, int AbonentID, bool IsRemoute, string Code)
        {
            // A null Code is replaced with an empty string before it is passed on.
            Code = Code ?? "";
            devicesManager.EditRouteTariffication(RouteID, AbonentID, IsRemoute, Code);
            LogHelper.WriteStatus(User, this, String.Format("Route (id: {0}) updated.", RouteID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/SaveRestriciton/{RouteID:int}/{CreditType:int}/{Credit:decimal}")]
        [HttpPost]
        public IActionResult RoutesGatewaysEditRestriction(int RouteID, int CreditType, decimal Credit, string Hardware)
        {
            // The manager takes Credit before CreditType, the reverse of the route template's
            // order.
            devicesManager.EditRouteRestriciotn(RouteID, Credit, CreditType, Hardware);
            LogHelper.WriteStatus(User, this, String.Format("Route (id: {0}) updated.", RouteID));
            return Json(new { Success = true });
        }

        [Route("Devices/RoutesGateways/SaveNetwork/{RouteID:int}/{PBXID:int}/{CallType:int}")]
        [HttpPost]
        public IActionResult RoutesGatewaysEditNetwork(int RouteID, int PBXID, int CallType)
        {
            // The three route values go to EditRouteNetwork unchanged and the update is logged
            // unconditionally.
            devicesManager.EditRouteNetwork(RouteID, PBXID, CallType);
            LogHelper.WriteStatus(User, this, String.Format("Route (id: {0}) updated.", RouteID));
            return Json(new { Success = true });
        }

        [Authorize(Roles = "admin")]
        [Route("Devices/3CX/Import/{ID:int}")]
        [HttpPost]
        public IActionResult ImportAbonentsFromTCX(int ID)
        {
            // The model reports success with counts of added and updated abonents.
            AddOrUpdateAbonentsResultModel result = devicesManager.ImportAbonentsFrom3CX(ID);
            if (result.IsSuccess)
            {
                // The logged total is Added plus Updated: 3 added and 2 updated log 5.
                LogHelper.WriteStatus(User, this, $"Imported from 3CX: {result.Added + result.Updated} (added: {result.Added}, updated: {result.Updated}).");
                // The message is HTML built from localized strings, with each count wrapped in a
                // kbd element.
                return Json(new { Success = true, Message = $"<p>{Resource.Importcompleted}</p><p>{Resource.Added}: <kbd>{result.Added}</kbd></p><p>{Resource.Updated}: <kbd>{result.Updated}</kbd></p>" });
            }
            else
            {
                LogHelper.WriteStatus(User, this, $"Failed to import subscribers from 3CX Phone System.");
                // Failure also returns Success true; the client tells the outcomes apart only by
                // Message.
                return Json(new { Success = true, Message = $"{Resource.FaildImportFrom3CX}" });
            }
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Same rule lookup as Load, so the export holds the same devices a user may see.
                TariscopeUser user = await userManager.GetUserAsync(User);
                Boolean isAdmin = await userManager.IsInRoleAsync(user, "admin");
                Dictionary<Int32, Boolean> devicesRules = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<Int32, Boolean>>(user.AllowedDevices ?? "") : null;
                Int32 nodeId = HttpContext.Session.GetInt(NODE_ID_KEY);

                // The export gets the node's full list without a search filter, loaded into
                // ForExport for the exporter to read.
                devicesManager.ForExport = devicesManager.Load(nodeId, null, isAdmin, devicesRules);
                // Headers are set before Save so the file uses the current culture's texts.
                LocalizationForExport();
                var exporter = new TariscopeExportFileManager();
                // The handler stores the exporter's success flag in ExportSuccess, which the
                // response below reports.
                exporter.ExportResult += ManagerExportResult;
                String ExportFilePath = TempPathManager.GetTempFileName(type);

                // Anything other than html, csv or pdf, including an unknown type, exports as
                // Excel.
                switch (type)
                {
                    case "html":
                        devicesManager.Format = (ExportTo.Html);
                        break;
                    case "csv":
                        // CSV output gets ".txt" appended to the temp path.
                        ExportFilePath += ".txt";
                        devicesManager.Format = (ExportTo.Csv);
                        break;
                    case "pdf":
                        devicesManager.Format = (ExportTo.Pdf);
                        break;
                    case "xlsx":
                    default:
                        devicesManager.Format = (ExportTo.Excel);
                        break;
                }
                // The manager itself is passed as the data source; Save is awaited so
                // ExportSuccess is set before it is read.
                await exporter.Save(devicesManager.Format, devicesManager, ExportFilePath);
                // The path is kept in session so DownloadExport serves only the file produced by
                // this export.
                HttpContext.Session.SetStringV(EXPORT_FILE_PATH_KEY, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Export devices to " + type + ".");
                return Json(new { Success = ExportSuccess, ExportFilePath = ExportFilePath });
            }
            catch (Exception e)
            {
                // On any exception the message and stack trace go back to the client with Success
                // false.
                return Json(new { Success = false, error = e.Message, StackTrace = e.StackTrace });
            }
        }


        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // The file parameter must equal the path Export stored in this session; any other
            // value, or an empty one, gets null.
            if (!String.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetStringV(EXPORT_FILE_PATH_KEY))
            {
                // The bytes are read into memory before the file is deleted, so each export can be
                // downloaded once.
                var data = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                // The download name uses type as its extension, so a CSV export stored with ".txt"
                // is offered with ".csv".
                return File(data, "application/octet-stream", $"Export_devices_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private void ManagerExportResult(Object sender, ExportResultEventArgs e)
        {
            // Stores the flag from the event for Export to return.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // ColumnHeaders must hold at least seven entries; indexes 0 to 6 get the localized
            // column titles in this order.
            devicesManager.ColumnHeaders[0] = Resource.Equipment;
            devicesManager.ColumnHeaders[1] = Resource.Type;
            devicesManager.ColumnHeaders[2] = Resource.Address;
            devicesManager.ColumnHeaders[3] = Resource.Contact;
            devicesManager.ColumnHeaders[4] = Resource.Telephone;
            devicesManager.ColumnHeaders[5] = Resource.Email;
            devicesManager.ColumnHeaders[6] = Resource.ID;
        }
    }
}
