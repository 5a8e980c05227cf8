/*
 * Admin pages and JSON endpoints for managing Tariscope API users: listing them with sorting kept
 * in cookies, adding, editing and deleting them, resetting passwords, setting claims, and showing
 * the API documentation partials. Most of the work is handed to the injected ApiUsersManager.
 * Export and DownloadExport must run in that order within one session: Export writes a temp file
 * and stores its path in the session, and DownloadExport serves that file only when the requested
 * path matches the stored one and lies in the export folder.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Configuration;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(AccessMenuItems))]
    [Authorize(Roles = "admin")]
    public class TariscopeApiController : BaseManagementController
    {
	    private readonly ApiUsersManager apiUsersManager;
        private const string EXPORT_FILE_KEY = "TariscopeApiUsersExportFile";
    	/// <summary>
    	/// Set only by ManagerExportResult when the export manager raises ExportResult during Save.
    	/// If the event never fires, it stays false and Export reports failure.
    	/// </summary>
    	private bool ExportSuccess;
        public TariscopeApiController(ApiUsersManager apiUsersManager)
        {
            this.apiUsersManager = apiUsersManager;
        }

        [Route("Integrations/TariscopeApi")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("Integrations/TariscopeApi/Load"), HttpGet]
        public IActionResult Load(string s)
        {
            // Cookies are read before the sort properties below, because SortColumnName and IsAsc
            // are taken from them.
            apiUsersManager.ReadCookies(Request, Response);

            ViewBag.columnArray = apiUsersManager.GetTableColumns();
            ViewBag.SortColName = apiUsersManager.SortColumnName;
            ViewBag.SortDir = apiUsersManager.IsAsc;

            return PartialView("UsersTable", apiUsersManager.Sort(apiUsersManager.Load(s)));
        }

        /// <summary>
        /// Api Documentation
        /// </summary>
        [Route("Integrations/TariscopeApi/Documentation"), HttpGet]
        public IActionResult Documentation()
        {
            return PartialView("ApiList");
        }

        /// <summary>
        /// Api Documentation.
        /// </summary>
        [Route("Integrations/TariscopeApi/Documentation/{Section}"), HttpGet]
        public IActionResult Documentation(string Section)
        {
            return PartialView("~/Views/TariscopeApi/Api/" + Section + ".cshtml");
        }

        [Route("Integrations/TariscopeApi/Documentation/Description"), HttpGet]
        public IActionResult Description()
        {
            return PartialView();
        }

        [Route("Integrations/TariscopeApi/ClaimsSetup/{ID:int}"), HttpGet]
        public IActionResult ClaimsSetup(int ID)
        {
            var user = apiUsersManager.Get(ID);
            if (user == null)
                return NotFound();

            ViewBag.Name = user.Username;

            // The model begins with a fixed set of claim keys. Stored claims only mark existing
            // keys as true, so a stored claim without a matching key is ignored.
            var model = new UpdateClaimsModel();

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                foreach (var c in ApiUsers.Instance(connection).GetClaims(user.ID))
                {
                    if (model.Claims.ContainsKey(c))
                        model.Claims[c] = true;
                }
            }

            return View(model);
        }

        [Route("Integrations/TariscopeApi/ClaimsSetup/{ID:int}"), HttpPost]
        public IActionResult ClaimsSetup(int ID, UpdateClaimsModel model)
        {
            apiUsersManager.UpdateClaims(ID, model);

            LogHelper.WriteStatus(User, this, $"The claims updated for the user (id: {ID})");

            return RedirectToAction("Index");
        }

        [Route("Integrations/TariscopeApi/SetSort"), HttpPost]
        public IActionResult SetSort(string colName)
        {
            apiUsersManager.ReadCookies(Request, Response);
            apiUsersManager.SetSort(Response, colName);

            return Json(new { Success = true });
        }

        [Route("Integrations/TariscopeApi/Add"), HttpPost]
        public IActionResult AddUser(string Username, string Password, string Description)
        {
            // Username uniqueness validation.
            var matchingUser = apiUsersManager.Get(Username);
            // The check happens before the password check, so an existing name is reported even
            // when the password is also empty.
            if (matchingUser != null)
                return Json(new { Success = false, Message = Resource.ApiUserAlreadyExist });

            if (string.IsNullOrWhiteSpace(Password))
                return Json(new { Success = false, Message = Resource.EmptyPasswordValidation });

            // Only the SHA-256 hash of the password is passed on, and a missing description is
            // stored as an empty string.
            apiUsersManager.AddApiUser(Username, Description ?? "", PasswordHelper.GetSHA256(Password));

            LogHelper.WriteStatus(User, this, $"Added a new api user - {Username}");

            return Json(new { Success = true });
        }

        [Route("Integrations/TariscopeApi/Update/{ID:int}"), HttpPost]
        public IActionResult UpdateUser(int ID, string Username, string Description)
        {
            // Username uniqueness validation.
            var matchingUser = apiUsersManager.Get(Username);
            // Finding the user's own record is allowed, so saving without changing the name
            // passes. The name only counts as taken when another ID already has it.
            if (matchingUser != null && matchingUser.ID != ID)
                return Json(new { Success = false, Message = Resource.ApiUserAlreadyExist });

            apiUsersManager.UpdateApiUser(ID, Username, Description ?? "");

            LogHelper.WriteStatus(User, this, $"The api user (id: {ID}) updated.");

            return Json(new { Success = true });
        }

        [Route("Integrations/TariscopeApi/ResetPassword/{ID:int}"), HttpPost]
        public IActionResult ResetPassword(int ID, string Password)
        {
            if (string.IsNullOrWhiteSpace(Password))
                return Json(new { Success = false, Message = Resource.EmptyPasswordValidation });

            // This overload receives a password hash, not a username and description as in
            // UpdateUser.
            apiUsersManager.UpdateApiUser(ID, PasswordHelper.GetSHA256(Password));

            LogHelper.WriteStatus(User, this, $"The api user (id: {ID}) password updated.");

            return Json(new { Success = true });
        }

        [Route("Integrations/TariscopeApi/Delete/{ID:int}"), HttpPost]
        public IActionResult Delete(int ID)
        {
            apiUsersManager.DeleteUser(ID);

            LogHelper.WriteStatus(User, this, $"Api user (id: {ID}) deleted.");

            return Json(new { Success = true });
        }

        [Route("Integrations/TariscopeApi/Get/{ID:int}"), HttpPost]
        public IActionResult Get(int ID)
        {
            var user = apiUsersManager.Get(ID);
            if (user == null)
                return NotFound();

            // The hash is cleared on the returned object before it is serialised, so it is not
            // sent to the client.
            user.PasswordHash = "";

            return Json(new { Success = true, User = user });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // An empty filter loads the whole user list for the export, whatever filter the
                // table view is using.
                apiUsersManager.ForExport = apiUsersManager.Load("");

                LocalizationForExport();

                var manager = new TariscopeExportFileManager();
                // The handler must be attached before Save so that ExportSuccess records the
                // result.
                manager.ExportResult += ManagerExportResult;
		
		// The CSV export gets ".txt" added to its temp path. The other formats use the path
		// exactly as returned.
		string ExportFilePath = TempPathManager.GetTempFileName(type); 
                switch (type)
                {
                    case "html":
                        apiUsersManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        apiUsersManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Csv;
                        break;
                    case "pdf":
                        apiUsersManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // "xlsx", and any type not listed above, falls through to Excel.
                    default:
                        apiUsersManager.Format = QuataRo.Tariscope.WebAdministration.Export.ExportTo.Excel;
                        break;
                }

                await manager.Save(
                    apiUsersManager.Format,
                    apiUsersManager,
                    ExportFilePath);

                LogHelper.WriteStatus(User, this, $"Export api users to {type}");

                // Remembering the path in the session is what lets DownloadExport accept this file
                // and reject any other path.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Success = ExportSuccess, File = ExportFilePath });
            }
            catch (Exception ex)
            {
                return Json(new { Success = false, Error = ex.Message, Trace = ex.StackTrace });
            }
        }


        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // The file is served only when all three checks pass: the path is not blank, it is in
            // the export folder for this type, and it is the path this session last exported.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The bytes are read into memory before the temp file is deleted, so the response
                // no longer needs the file on disk.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                // The time parts are joined without zero-padding, so a month of 3 and a day of 5
                // give "35", not "0305".
                return File(fileBytes, System.Net.Mime.MediaTypeNames.Application.Octet, $"Export_api_users_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            return null;
        }

        private static bool IsInExportFolder(string file, string type)
        {
            // A fresh temp file name for the type is made only to learn which folder exports go
            // to. Both paths are made full first, so relative paths or ".." segments are resolved
            // before the comparison.
            string exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            string fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            // The folders are compared exactly and case-sensitively, so a file in a subfolder of
            // the export folder does not match.
            return !string.IsNullOrEmpty(exportFolder) && string.Equals(fileFolder, exportFolder, StringComparison.Ordinal);
        }

        [NonAction]
        void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        void LocalizationForExport()
        {
            // The first two column headers are replaced with localized text before exporting,
            // which assumes the list has at least two entries.
            apiUsersManager.ColumnHeaders[0] = Resource.ADUserName;
            apiUsersManager.ColumnHeaders[1] = Resource.Description;
        }
    }
}
