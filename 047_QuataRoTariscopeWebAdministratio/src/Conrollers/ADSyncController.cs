using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.Syncronization;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.LDAP.Managers;
using QuataRo.Tariscope.WebAdministration.LDAP.Models;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Roles = "admin")]
    public class ADSyncController : BaseManagementController
    {
        private readonly ADManager adManager;
        private readonly Managers.ADHelpManager adHelpManager;

        /// <summary>
        /// Static, so this model is shared by every request and every admin session; Edit sets it.
        /// GetChildren and GetDepartment read the copy kept per user in editModels.
        /// </summary>
        public static LDAPModel p_model;
        /// <summary>
        /// Static and shared across all users: Add and AddAndImport clear it and Edit sets it;
        /// GetChildren and GetDepartment decide their view state from editModels.
        /// </summary>
        public static bool profileEditing;
        /// <summary>
        /// The profile being edited, kept per user; a user with no entry is creating a profile.
        /// </summary>
        private static readonly ConcurrentDictionary<string, LDAPModel> editModels = new ConcurrentDictionary<string, LDAPModel>(StringComparer.Ordinal);

        private string EditKey => User?.Identity?.Name ?? String.Empty;
        private bool ExportSuccess;
        /// <summary>
        /// Shared across controller instances because a new controller is created for each request,
        /// while the download comes in a later request than the export.
        /// </summary>
        private static readonly ConcurrentDictionary<string, byte> exportFiles = new ConcurrentDictionary<string, byte>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Главный конструктор <see cref="ADSyncController"/>
        /// </summary>
        /// <param name="adManager">менеджер AD</param>
        /// <param name="adHelpManager">менеджер-помощник AD</param>
        public ADSyncController(ADManager adManager, Managers.ADHelpManager adHelpManager)
        {
            this.adManager = adManager;
            this.adHelpManager = adHelpManager;
        }

        #region Get

        /// <summary>
        /// Действие главной страницы.
        /// </summary>
        [Route("ADSync")]
        public IActionResult Index()
        {
            ViewBag.NeedImport = 0; // не нужно делать импорт
            return View();
        }

        /// <summary>
        /// Действие получения списка профилей.
        /// </summary>
        /// <param name="s">искомое слово</param>
        [Route("ADSync/GetProfiles")]
        public IActionResult GetProfiles(string s)
        {
            adHelpManager.ReadCookies(Request, Response);
            ViewBag.SortColName = adHelpManager.SortColumnName;
            ViewBag.SortDir = adHelpManager.IsAsc;

            return PartialView("ProfilesTables", adHelpManager.Sort(adManager.GetProfiles(s)));
        }

        /// <summary>
        /// Действие импорта из указанного профиля.
        /// </summary>
        /// <param name="Name">имя профиля</param>
        [Route("ADSync/Import")]
        [HttpPost]
        public IActionResult StartImport(string Name)
        {
            // Reset runs after the import so selections and state from this run do not carry into
            // the next one.
            adManager.StartImport(Name);
            adManager.Reset();

            LogHelper.WriteStatus(User, this, $"Imported abonents from AD (profile: {Name}).");

            return Json(new { Success = true, Message = Resource.ADImportCompleted });
        }

        /// <summary>
        /// Действие импорта без профиля.
        /// </summary>
        [Route("ADSync/ImportFrom")]
        [HttpPost]
        public IActionResult StartImportFrom()
        {
            adManager.StartImportFrom();
            adManager.Reset();

            LogHelper.WriteStatus(User, this, $"Imported abonents from AD (withour profile).");

            return Json(new { Success = true, Message = Resource.ADImportCompleted });
        }

        /// <summary>
        /// Действие установки сортировки таблицы профилей.
        /// </summary>
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Cookies are read first so the current sort column and direction are known before
            // SetSort changes them.
            adHelpManager.ReadCookies(Request, Response);
            adHelpManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        /// <summary>
        /// Действие для страницы создания профиля.
        /// </summary>
        [Route("ADSync/Add")]
        public IActionResult Add()
        {
            profileEditing = false;
            editModels.TryRemove(EditKey, out _);
            // Reset clears state left from an earlier browse, edit or import before a new profile
            // form is shown.
            adManager.Reset();
            ViewBag.RPs = adManager.GetRatePlanes();

            ViewBag.Editing = profileEditing; // создание, не редактирование
            return View("EditProfile", new LDAPModel(String.Empty));
        }

        /// <summary>
        /// Действие для создания нового профиля.
        /// </summary>
        [Route("ADSync/Add")]
        [HttpPost]
        public IActionResult Add(LDAPModel model)
        {
            bool res = adManager.SaveProfile(model);

            if (res)
                LogHelper.WriteStatus(User, this, $"Add AD profile ({model.ProfileName}) successfully.");
            else
                LogHelper.WriteStatus(User, this, $"AD profile ({model.ProfileName}) not saved.");

            ViewBag.NeedImport = 0; // не нужно делать импорт
            return View("Index");
        }

        /// <summary>
        /// Действие редактирования существующего профиля.
        /// </summary>
        /// <param name="profileName">имя существующего профиля</param>
        [Route("ADSync/Edit")]
        [HttpGet]
        public IActionResult Edit(string profileName)
        {
            profileEditing = true;
            // Reset clears earlier state before p_model is replaced with the profile being edited.
            adManager.Reset();
            ViewBag.RPs = adManager.GetRatePlanes();

            p_model = new LDAPModel(profileName);
            editModels[EditKey] = p_model;
            ViewBag.model = p_model;

            ViewBag.Editing = profileEditing; // редактирование, НЕ создание
            return View("Edit", p_model);
        }

        /// <summary>
        /// Действие сохранения, измененного профиля.
        /// </summary>
        [Route("ADSync/Edit")]
        [HttpPost]
        public IActionResult Edit(LDAPModel model)
        {
            bool res = adManager.SaveProfile(model);

            if (res)
                LogHelper.WriteStatus(User, this, $"Add AD profile ({model.ProfileName}) successfully.");
            else
                LogHelper.WriteStatus(User, this, $"AD profile ({model.ProfileName}) not saved.");

            ViewBag.NeedImport = 0; // не нужно делаь импорт
            return View("Index");
        }

        /// <summary>
        /// Действие страницы создания нового профиля, с последующим импортом.
        /// </summary>
        [Route("ADSync/AddAndImport")]
        public IActionResult AddAndImport()
        {
            profileEditing = false;
            editModels.TryRemove(EditKey, out _);
            adManager.Reset();
            ViewBag.RPs = adManager.GetRatePlanes();

            ViewBag.Editing = profileEditing; // создание, не редактирование
            return View("EditProfile", new LDAPModel(String.Empty) { ForImport = true });
        }

        /// <summary>
        /// Действие создания нового профиля с указанием Copy to, так-же создание снапшота выбраных для переноса элементов AD.
        /// </summary>
        [Route("ADSync/AddAndImport")]
        [HttpPost]
        public IActionResult AddAndImport(LDAPModel model)
        {
            // The profile is stored only when the user asked to save it and gave a non-blank name;
            // the import below runs either way.
            if (model.SaveProfile && !String.IsNullOrWhiteSpace(model.ProfileName))
            {
                bool success = adManager.SaveProfile(model);
                if (success)
                    LogHelper.WriteStatus(User, this, $"Add AD profile ({model.ProfileName}) successfully.");
                else
                    LogHelper.WriteStatus(User, this, $"AD profile ({model.ProfileName}) not saved.");
            }

            // The processed model is kept on the manager so the import started later by
            // StartImportFrom can use it.
            adManager.ForImport = adManager.ProcessModel(model);

            // The value 1 tells the Index view to start the import after the page loads.
            ViewBag.NeedImport = 1; // нужно сделать импорт
            return View("Index");
        }

        /// <summary>
        /// Действие удаление профиля.
        /// </summary>
        /// <param name="Name">имя профиля для удаления</param>
        [Route("ADSync/Delete")]
        [HttpPost]
        public IActionResult Delete(string Name)
        {
            bool success = adManager.DeleteProfile(Name);

            if (success)
                LogHelper.WriteStatus(User, this, $"AD profile '{Name}' was removed.");
            else
                LogHelper.WriteStatus(User, this, $"Can not remove AD profile '{Name}'.");

            return Json(new { success });
        }

        /// <summary>
        /// Действие выполнения приконекте к AD серверу.
        /// </summary>
        /// <param name="model">модель подключения к AD-серверу</param>
        [Route("ADSync/Connect")]
        [HttpPost]
        public IActionResult Connect([FromForm] LDAPLoginCredentialsModel model)
        {
            bool success = adManager.Connect(model);

            LogHelper.WriteStatus(User, this, success ? $"Connected to Active Directory ({model.ServerName}) successfully" : $"Connected to Active Directory ({model.ServerName}) failure.");
            return Json(new { success, message = success ? Resource.ADConnectionSuccess : adManager.Message, url = adManager.Url });
        }

        /// <summary>
        /// Действие получения детей элемента AD.
        /// </summary>
        /// <param name="GUID">GUID элемента</param>
        [Route("ADSync/GetChildren")]
        [HttpGet]
        public IActionResult GetChildren(string GUID, string Editing)
        {
            editModels.TryGetValue(EditKey, out LDAPModel model);
            if (model != null)
            {
                // These values are set only while a profile is being edited, so the children view
                // can mark elements already chosen in that profile.
                ViewBag.Editing = true; // редактирование, НЕ создание
                ViewBag.p_model = model;
            }

            // An empty GUID means the tree is being opened from the top, so the directory root is
            // listed.
            if (String.IsNullOrWhiteSpace(GUID))
                return PartialView("ElementsTable", adManager.GetChildren(adManager.GetRoot(), model));
            else
                return PartialView("ElementsTable", adManager.GetChildren(GUID, model));
        }

        #endregion

        #region Save

        /// <summary>
        /// Действие сохранения выбранного элемента AD.
        /// </summary>
        /// <param name="GUID">GUID элемента</param>
        /// <param name="state">выбран или нет</param>
        [Route("ADSync/SaveSelected")]
        [HttpPost]
        public IActionResult SevSelect(string GUID, bool state)
        {
            adManager.SetSelect(GUID, state);
            return Json(new { success = true });
        }

        #endregion

        #region Attributes

        /// <summary>
        /// Действие получения атрибутов элемента AD.
        /// </summary>
        /// <param name="GUID">GUID элемента</param>
        [Route("ADSync/GetAttributes")]
        [HttpGet]
        public IActionResult GetAttributes(string GUID)
        {
            return PartialView("AttributesTable", String.IsNullOrWhiteSpace(GUID) ? adManager.GetAttributes(adManager.GetRoot()) : adManager.GetAttributes(adManager.GetElementByGUID(adManager.GetCredentials(), GUID)));
        }

        /// <summary>
        /// Действие получения пути.
        /// </summary>
        [Route("ADSync/GetPathes")]
        [HttpPost]
        public IActionResult GetPathes()
        {
            return Json(new { success = true, pathes = adManager.GetPathes()});
        }

        #endregion

        #region Departments

        /// <summary>
        /// Действие получения списка отделов.
        /// </summary>
        [Route("ADSync/GetDepartment")]
        [HttpGet]
        public IActionResult GetDepartment()
        {
            editModels.TryGetValue(EditKey, out LDAPModel model);
            ViewBag.Editing = model != null;
            // When editing, the profile's saved root department is preselected; -1 means no
            // department is preselected for a new profile.
            if (model != null)
                ViewBag.DepartmentID = model.profile.SQLRootDepartment;
            else
                ViewBag.DepartmentID = -1;

            return PartialView("DepartmensTable", adManager.GetDepartments());
        }

        #endregion

        /// <summary>
        /// Действие экспорта в файл.
        /// </summary>
        /// <param name="type">расширение файла экспорта</param>
        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                adHelpManager.ProfilesForExport = SyncronizeConfiguration.GetProfiles();
                adHelpManager.ColumnName = Resource.ADProfileName;

                var manager = new TariscopeExportFileManager();
                // The handler stores the outcome in ExportSuccess, which is returned once Save
                // completes.
                manager.ExportResult += ManagerExportResult;

                // The temp name is built from the requested type before the switch, so an unknown
                // type still keeps its own extension while the content is written as Excel.
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "xlsx":
                        adHelpManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        adHelpManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // For "csv", the file gets an extra ".txt" extension and is written in
                        // text format.
                        ExportFilePath += ".txt";
                        adHelpManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        adHelpManager.Format = ExportTo.Pdf;
                        break;
                    // Any other type falls back to Excel format.
                    default:
                        adHelpManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(adHelpManager.Format, adHelpManager, ExportFilePath);

                // Only paths recorded here can be fetched by DownloadExport, which removes the
                // entry on first use, so each export file can be downloaded once. Keys are full
                // paths compared case-insensitively, so a differently cased or relative form of
                // the same path still matches.
                exportFiles[Path.GetFullPath(ExportFilePath)] = 0;

                LogHelper.WriteStatus(User, this, $"Export AD profiles to {type}.");

                return Json(new { Success = ExportSuccess, Path = ExportFilePath });
            }
            catch (System.Exception ex)
            {
                return Json(new { Success = false, Message = ex.Message, ex.StackTrace});
            }
        }
        /// <summary>
        /// Действие отправки файла экспорта.
        /// </summary>
        /// <param name="file">путь до файла</param>
        /// <param name="type">тип файла</param>
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // The path is normalised before lookup so it matches the key stored by Export.
            // TryRemove succeeds for only one caller, so two concurrent requests for the same file
            // cannot both read and delete it.
            if (!String.IsNullOrWhiteSpace(file) && exportFiles.TryRemove(Path.GetFullPath(file), out _))
            {
                file = Path.GetFullPath(file);
                // The content is read into memory before the file is deleted, so the response does
                // not depend on the file still existing on disk.
                byte[] fileContent = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                // Date parts are not zero-padded, so names can differ in length: 9:05:07 on 3
                // January 2024 gives "2024139 57"-style digits "202413957" with no separators. The
                // extension comes from the request, not from the file actually written.
                return File(fileContent, System.Net.Mime.MediaTypeNames.Application.Octet, $"Export_ad_profiles_{System.DateTime.Now.Year}{System.DateTime.Now.Month}{System.DateTime.Now.Day}{System.DateTime.Now.Hour}{System.DateTime.Now.Minute}{System.DateTime.Now.Second}.{type}");
            }

            // An empty, unknown or already downloaded path yields no file.
            return null;
        }

        /// <summary>
        /// Экспорт завершен.
        /// </summary>
        [NonAction]
        void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Export reads this flag after awaiting Save, so the result reported to the client is
            // whatever the handler set during that save; if the event never fires, the default
            // false is returned.
            ExportSuccess = e.Successful;
        }
    }
}
