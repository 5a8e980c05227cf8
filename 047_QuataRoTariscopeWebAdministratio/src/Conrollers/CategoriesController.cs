/*
 * Serves the category administration pages and their JSON endpoints. When a search term is given,
 * categories come back as a flat sorted table; otherwise they come back as a tree. Admins can add,
 * edit, fetch and delete categories. Sort state is kept in cookies, which the manager reads before
 * sorting or changing the sort. Export is a two-step flow: Export writes a temporary file and
 * records its path in session, then DownloadExport serves that exact path once and deletes it.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    public class CategoriesController : BaseManagementController
    {
        #region Private field
        private readonly CategoriesManager categoriesManager;
        /// <summary>
        /// Set only by ManagerExportResult when the export manager raises ExportResult during Save.
        /// If the event never fires, Export reports whatever this holds, which is false on a new
        /// controller instance.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key that ties a download to the export made in the same session. A later export
        /// overwrites it, so only the latest file can be downloaded.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeCategoriesExportFile";

        #endregion

        #region Constructor
        public CategoriesController(CategoriesManager categoriesManager)
        {
            this.categoriesManager = categoriesManager;
        }
        #endregion

        #region Actions
        [Route("Categories")]
        [HttpGet]
        public IActionResult Index()
        {
            return View();
        }

        [Route("Categories/Get")]
        [HttpGet]
        public IActionResult GetCategories(string search)
        {
            // Cookies are read first so that SortColumnName and IsAsc hold the saved sort before
            // the view gets them and before Sort applies them.
            categoriesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = categoriesManager.SortColumnName;
            ViewBag.SortDir = categoriesManager.IsAsc;
            // A null, empty or whitespace-only search skips the flat table and shows the tree,
            // which is not passed through Sort.
            if (!string.IsNullOrWhiteSpace(search))
            {
                return PartialView("CategoriesTable", categoriesManager.Sort(categoriesManager.LoadCategories(search)));
            }
            return PartialView("CategoriesTreeTable", categoriesManager.LoadCategoriesTree());
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Loads the saved sort state before SetSort writes the new one to the response.
            categoriesManager.ReadCookies(Request, Response);
            categoriesManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }
        #endregion

        [Authorize(Roles = "admin")]
        [Route("Categories/Delete/{id}")]
        [HttpPost]
        public IActionResult DeleteCategory(int ID)
        {
            // The parent ID is read before the delete, while the category still exists. It is
            // returned whether or not the delete succeeds.
            int parentID = categoriesManager.GetParentID(ID);

            var isSuccess = categoriesManager.DeleteCategory(ID);

            if (isSuccess)
            {
                LogHelper.WriteStatus(User, this, $"Category (id: {ID}) removed.");
            }

            return Json(new { Success = isSuccess, ParentID = parentID });
        }

        [Authorize(Roles = "admin")]
        [Route("Categories/Save/{ID:int}/{ParentID:int}")]
        [HttpPost]
        public IActionResult SaveCategory(int ID, int ParentID, string Name, string Description)
        {
            bool isSuccess = false;
            int assignID = 0;
            // An ID of 0 means add. AddCategory's return value becomes AssignID, and only a value
            // above 0 counts as success. For example, a return of 15 gives Success true and
            // AssignID 15, while 0 gives Success false.
            if (ID == 0)
            {//add
                assignID = categoriesManager.AddCategory(Name, Description, ParentID);
                isSuccess = assignID > 0;
            }
            else
            {
                // When editing, the ParentID route value is not passed on, and the existing ID is
                // echoed back as AssignID.
                isSuccess = categoriesManager.EditCategory(ID, Name, Description);
                assignID = ID;
            }
            if (isSuccess)
            {
                if (ID == 0)
                {
                    LogHelper.WriteStatus(User, this, $"Add new category - '{Name} (id: {assignID})'.");
                }
                else
                {
                    LogHelper.WriteStatus(User, this, $"Category (id: {ID}) was edited.");
                }
            }
            return Json(new { Success = isSuccess, AssignID = assignID });
        }

        [Authorize(Roles = "admin")]
        [Route("Categories/GetCategory/{id}")]
        [HttpPost]
        public IActionResult GetCategory(int ID)
        {
            // The JSON property name is spelled as it stands, so clients read it under that exact
            // name.
            return Json(new { Success = true, Copmponent = categoriesManager.GetCategory(ID) });
        }

        #region Export
        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // The manager serves as both the data source and the header holder that Save
                // receives, so rows and localized headers are set on it first.
                categoriesManager.CategoriesForExport = categoriesManager.LoadCategories("");
                LocalizationForExport();

                TariscopeExportFileManager exportManager = new TariscopeExportFileManager();
                // Subscribed before Save so the result event can set ExportSuccess.
                exportManager.ExportResult += ManagerExportResult;

                string ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(type);

                // The temp name has already been made from the raw type, so an unknown type still
                // exports as Excel under that name. CSV is the one case that appends ".txt" to the
                // path.
                switch (type)
                {
                    case "xlsx":
                        categoriesManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        categoriesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        categoriesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        categoriesManager.Format = ExportTo.Pdf;
                        break;
                    default:
                        categoriesManager.Format = ExportTo.Excel;
                        break;
                }

                await exportManager.Save(categoriesManager.Format, categoriesManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export categories to {type}.");
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Success = ExportSuccess, filePath = ExportFilePath });
            }
            catch (Exception e)
            {
                // Any failure, including one inside Save, returns Success false with the
                // exception's message and stack trace.
                return Json(new { Success = false, Message = e.Message, StackTrace = e.StackTrace });
            }
        }


        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
#pragma warning disable CA1416 // This call site is reachable on all platforms. 'FileResult.FileResult(byte[], string?)' is unsupported on: 'ios', 'maccatalyst', 'tvos'
            // All three checks must pass: the path is non-blank, it lies in the export temp
            // folder, and it matches the path stored in this session.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The whole file is read into memory before it is deleted, so the response does
                // not depend on the file still being on disk.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                // The download name is built from unpadded local time parts, so two different
                // moments can produce the same name.
                return File(fileBytes, System.Net.Mime.MediaTypeNames.Application.Octet, $"Export_categories_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            // Returned when any check fails.
            return null;
#pragma warning restore CA1416 // This call site is reachable on all platforms. 'FileResult.FileResult(byte[], string?)' is unsupported on: 'ios', 'maccatalyst', 'tvos'
        }

        [NonAction]
        private static bool IsInExportFolder(string file)
        {
            // The export folder is found by asking TempPathManager for a name and taking its
            // directory. Both sides use full paths, so relative segments are resolved before the
            // case-insensitive comparison.
            string exportFolder = Path.GetDirectoryName(Path.GetFullPath(Managers.Managers.TempPathManager.GetTempFileName("xlsx")));
            string fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            return !string.IsNullOrEmpty(exportFolder)
                && string.Equals(fileFolder, exportFolder, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e) => ExportSuccess = e.Successful;

        [NonAction]
        private void LocalizationForExport()
        {
            // Headers are written at the slots the enum positions give, so the enum order must
            // match ColumnHeaders.
            categoriesManager.ColumnHeaders[(int)ExportableCategoriesPos.Name] = Resource.Name;
            categoriesManager.ColumnHeaders[(int)ExportableCategoriesPos.Description] = Resource.Description;
        }
        #endregion

    }
}
