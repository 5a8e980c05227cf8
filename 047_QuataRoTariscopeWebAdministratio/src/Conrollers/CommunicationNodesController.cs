using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [Authorize(Policy = "adminandcomp")]
    [ServiceFilter(typeof(AccessMenuItems))]
    public class CommunicationNodesController : BaseManagementController
    {
        private readonly CommunicationNodesManager communicationNodesManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly LicenseService licenseService;
        private static readonly ConcurrentDictionary<string, bool> exportFiles = new ConcurrentDictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        public object ExportSuccess { get; private set; }
        public CommunicationNodesController(CommunicationNodesManager communicationNodesManager, UserManager<TariscopeUser> userManager, LicenseService licenseService)
        {
            this.communicationNodesManager = communicationNodesManager;
            this.userManager = userManager;
            this.licenseService = licenseService;
        }

        [Route("CommunicationNodes/Management")]
        public async Task<IActionResult> Index()
        {
            var info = await licenseService.GetInfoAsync();
            var isProv = info.IsProvider;
            _ = int.TryParse(info.RestrictTypesKey, out int keyType);
            communicationNodesManager.SetSettings((int?)(isProv ? 1 : 0), (int?)keyType, null, false);
            return View();
        }

        [Route("CommunicationNodes/Get")]
        public async Task<IActionResult> GetNodes(string Search)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowedNodes = !isAdmin ?
                JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "") : null;
            communicationNodesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = communicationNodesManager.SortColumnName;
            ViewBag.SortDir = communicationNodesManager.IsAsc;
            return PartialView("NodesTable", communicationNodesManager.Search(communicationNodesManager.Sort(communicationNodesManager.LoadNodes(isAdmin, allowedNodes)), Search));
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            bool result = communicationNodesManager.Delete(ID);
            if (result) LogHelper.WriteStatus(User, this, $"Node (id: {ID}) was removed.");
            return Json(new { d = result });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/ClearCache/{Type:int}")]
        [HttpPost]
        public IActionResult ClearCache(int Type)
        {
            var count = communicationNodesManager.ClearCache(Type);
            if (count > 0) LogHelper.WriteStatus(User, this, $"Telephone cache was clearing. Removed records: {count}");
            return Json(new { d = true });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/Rename/{ID:int}")]
        [HttpPost]
        public IActionResult Rename(int ID, string Name)
        {
            communicationNodesManager.Rename(ID, Name);
            LogHelper.WriteStatus(User, this, $"Node (id: {ID}) was renamed.");
            return Json(new { d = true });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/Add")]
        [HttpPost]
        public async Task<IActionResult> Add(string Name)
        {
            var node = communicationNodesManager.Add(Name, Resource.NewPBX);
            LogHelper.WriteStatus(User, this, $"Node (id: {node.ID}) was added.");
            var newNode = communicationNodesManager.GetNodeForAdd(node.ID);
            bool isRestr = await licenseService.IsRestrict();
            return Json(new { d = true, node = newNode, re = isRestr });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/GetSettings")]
        [HttpPost]
        public IActionResult GetSettings()
        {
            return Json(new { d = true, sn = communicationNodesManager.GetSettings() });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/GetCodesInfo")]
        [HttpPost]
        public IActionResult GetCodesInfo()
        {
            return Json(new { d = true, countCodes = communicationNodesManager.GetTelephones(), countCache = communicationNodesManager.GetTelephonesInCache() });
        }

        [Authorize(Roles = "admin")]
        [Route("CommunicationNodes/SetSettings/{UseAccount:int?}/{Limiting:int?}/{Raiting:int?}")]
        [HttpPost]
        public IActionResult SetSettings(int? UseAccount, int? Limiting, int? Raiting, bool AutoID)
        {
            if (UseAccount.HasValue) if (UseAccount.Value == -1) UseAccount = null;
            if (Limiting.HasValue) if (Limiting.Value == -1) Limiting = null;
            if (Raiting.HasValue) if (Raiting.Value == -1) Raiting = null;
            communicationNodesManager.SetSettings(UseAccount, Limiting.HasValue ? communicationNodesManager.IndexToLimitingValue(Limiting.Value) : null, Raiting, AutoID);
            LogHelper.WriteStatus(User, this, "Nodes settings was changed.");
            return Json(new { d = true });
        }

        [Route("CommunicationNodes/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            communicationNodesManager.ReadCookies(Request, Response);
            communicationNodesManager.SetSort(Response, colName);
            return Json(new { d = true });
        }

        [IgnoreLicenseFilter]
#if !DEBUG
        [AllowAnonymous]
#endif
        [Route("CommunicationNodes/GetMenu")]
        public async Task<IActionResult> GetMenu()
        {
            try
            {
                TariscopeUser user = await userManager.GetUserAsync(User);
                var isAdmin = await userManager.IsInRoleAsync(user, "admin");
                Dictionary<int, bool> allowedNodes = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "") : null;
                Dictionary<int, bool> allowedDevs = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") : null;
                var nodes = communicationNodesManager.GetMenuEntry(isAdmin, allowedNodes, allowedDevs);
                bool isRestr = await licenseService.IsRestrict();
                return Json(new { d = true, n = nodes, re = isRestr });
            }
            catch {}
            return Json(new { d = true, n = communicationNodesManager.GetMenuEntry(false, new Dictionary<int, bool>(), new Dictionary<int, bool>()), re = false });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                TariscopeUser user = await userManager.GetUserAsync(User);
                var isAdmin = await userManager.IsInRoleAsync(user, "admin");
                Dictionary<int, bool> allowedNodes = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "") : null;
                LocalizationForExport();
                communicationNodesManager.ForExport = communicationNodesManager.LoadNodes(isAdmin, allowedNodes);
                TariscopeExportFileManager exportMgr = new TariscopeExportFileManager();
                exportMgr.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "xlsx":
                    default:
                        communicationNodesManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Excel;
                        break;
                    case "html":
                        communicationNodesManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        communicationNodesManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Csv;
                        break;
                    case "pdf":
                        communicationNodesManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Pdf;
                        break;
                }
                await exportMgr.Save(communicationNodesManager.Format, communicationNodesManager, ExportFilePath);
                exportFiles[Path.GetFullPath(ExportFilePath)] = true;
                LogHelper.WriteStatus(User, this, "Export nodes to " + type + ".");
                return Json(new { d = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception ex)
            {
                return Json(new { d = false, m = ex.Message, s = ex.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_nodes")
        {
            if (!string.IsNullOrWhiteSpace(file))
            {
                string fullPath;
                try
                {
                    fullPath = Path.GetFullPath(file);
                }
                catch (Exception)
                {
                    return null;
                }
                if (!exportFiles.TryRemove(fullPath, out _)) return null;
                file = fullPath;
                var filebytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file)) System.IO.File.Delete(file);
                return File(filebytes, "application/octet-stream", $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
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
            communicationNodesManager.ColumnName[0] = Resource.NodeName;
            communicationNodesManager.ColumnName[1] = Resource.ActiveSubscribers;
            communicationNodesManager.ColumnName[2] = Resource.ActiveExtensions;
            communicationNodesManager.ColumnName[3] = Resource.Equipments;
            communicationNodesManager.ColumnName[4] = Resource.ID;
        }
    }
}
