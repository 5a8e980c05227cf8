/*
 * Admin-only MVC controller that manages issue types: it lists and searches them with a sort order
 * kept in cookies, shows add and edit forms, deletes, and exports the list to a file for download.
 * Sort state lives in issueTypeStoreDataManager and is reloaded from the request cookies at the
 * start of each action that uses it. Export and DownloadExport work as a pair, linked through one
 * session value: Export writes a temp file and stores its path, and DownloadExport serves a path
 * only if it matches that value and lies in the temp folder. Outcomes of add, edit, delete and
 * export are written through LogHelper.WriteStatus.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// The role check on the class applies to every action, including the JSON and file endpoints.
    /// </summary>
    [Authorize(Roles = "admin")]
    public class IssueTypeController : BaseManagementController
    {
        private readonly UserManager<TariscopeUser> userManager;

        private readonly IssueTypeStoreDataManager issueTypeStoreDataManager;

        private readonly IssueManager issueManager;
        /// <summary>
        /// Session key under which Export stores the path of the file it wrote, so DownloadExport
        /// can serve only the file from this session's latest export.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeIssueTypeExportFile";

        public IssueTypeController(UserManager<TariscopeUser> userManager,
                                   IssueTypeStoreDataManager issueTypeStoreDataManager,
                                   IssueManager issueManager)
        {
            this.userManager = userManager;
            this.issueTypeStoreDataManager = issueTypeStoreDataManager;
            this.issueManager = issueManager;
        }

        #region Views

        [HttpGet]
        [Route("Issue/Settings")]
        public IActionResult Settings()
        {
            return View("~/Views/Issue/Settings.cshtml");
        }

        [HttpGet]
        [Route("Issue/IssueType/Search")]
        public IActionResult SearchIssueTypes(string e)
        {
            // Cookies are read first so that SortColumnName and IsAsc hold the stored sort state
            // when the view needs them.
            issueTypeStoreDataManager.ReadCookies(Request, Response);

            ViewBag.SortColName = issueTypeStoreDataManager.SortColumnName;
            ViewBag.SortDir = issueTypeStoreDataManager.IsAsc;

            // Pipeline: all issue types, then those matching the search term e, then sorted by the
            // stored column and direction.
            return PartialView("~/Views/Issue/IssueTypesTable.cshtml", issueTypeStoreDataManager.Sort(issueManager.SearchIssueTypes(issueManager.GetIssueTypes(), (e))));
        }

        #endregion Views

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The stored sort state is loaded from cookies before SetSort changes it and writes to
            // the response.
            issueTypeStoreDataManager.ReadCookies(Request, Response);

            issueTypeStoreDataManager.SetSort(Response, colName);
            return Json(new {result = true});
        }

        [HttpPost]
        [Route("Issue/IssueType/Delete/{ID:int}")]
        public IActionResult DeleteIssueType(int ID)
        {
            // The boolean result chooses the log message and is returned as-is in the JSON.
            bool res = issueManager.DeleteIssueType(ID);

            if (res)
            {
                LogHelper.WriteStatus(User, this, string.Format("Issue type (id: {0}) was removed.", ID));
            }
            else
            {
                LogHelper.WriteStatus(User, this, string.Format("Issue type (id: {0}) can not be removed.", ID));
            }

            return Json(new {result = res});
        }

        #region Add IssueType

        [HttpGet]
        [Route("Issue/IssueType/Add")]
        public async Task<IActionResult> AddIssueType()
        {
            // Map of email to display name for the assignable-user list: admins come first, then
            // issue managers whose email is not already a key, so a user in both roles gets the
            // admin entry.
            Dictionary<string, string> dic = new Dictionary<string, string>();

            IList<TariscopeUser> admins = await userManager.GetUsersInRoleAsync("admin");
            IList<TariscopeUser> issueManagers = await userManager.GetUsersInRoleAsync("issuemanager");

            foreach (var item in admins)
            {
                dic.Add(item.Email, item.Name);
            }

            foreach (var item in issueManagers)
            {
                if (!dic.ContainsKey(item.Email))
                {
                    dic.Add(item.Email, item.Name);
                }
            }

            ViewBag.Users = dic;

            // The add form uses the same view as edit, with a blank issue type from
            // GetEmptyIssueType.
            return View("~/Views/Issue/EditIssueType.cshtml", issueManager.GetEmptyIssueType());
        }

        [HttpPost]
        [Route("Issue/IssueType/Add")]
        public IActionResult AddIssueType(DAL.IssueType issueType)
        {
            // The posted form is bound to DAL.IssueType; the browser is redirected whatever the
            // result, which shows up only in the log.
            bool res = issueManager.AddIssueType(issueType);

            if (res)
            {
                LogHelper.WriteStatus(User, this, "Added new Issue Type (name: " + issueType.Name + ").");
            }
            else
            {
                LogHelper.WriteStatus(User, this, "Cannot add new Issue Type (name: " + issueType.Name + ").");
            }

            return RedirectToAction("Settings", "IssueType");
        }

        #endregion Add IssueType

        #region Edit IssueType

        [HttpGet]
        [Route("Issue/IssueType/Edit/{ID:int}")]
        public async Task<IActionResult> EditIssueType(int ID)
        {
            // Builds the same email-to-name map as AddIssueType: admins first, then issue managers
            // not already listed.
            Dictionary<string, string> dic = new Dictionary<string, string>();

            IList<TariscopeUser> admins = await userManager.GetUsersInRoleAsync("admin");
            IList<TariscopeUser> issueManagers = await userManager.GetUsersInRoleAsync("issuemanager");

            foreach (var item in admins)
            {
                dic.Add(item.Email, item.Name);
            }

            foreach (var item in issueManagers)
            {
                if (!dic.ContainsKey(item.Email))
                {
                    dic.Add(item.Email, item.Name);
                }
            }

            ViewBag.Users = dic;

            // The same edit view is filled with the issue type loaded by ID.
            return View("~/Views/Issue/EditIssueType.cshtml", issueManager.GetIssueType(ID));
        }

        [HttpPost]
        [Route("Issue/IssueType/Edit/{*url}")]
        public IActionResult EditIssueType(DAL.IssueType issueType)
        {
            bool res = issueManager.SaveIssueType(issueType);

            if (res)
            {
                LogHelper.WriteStatus(User, this, string.Format("Issue Type (id: {0}) was edited.", issueType.ID));
            }
            else
            {
                LogHelper.WriteStatus(User, this, string.Format("Cannot edit Issue Type (id: {0}).", issueType.ID));
            }

            return RedirectToAction("Settings", "IssueType");
        }

        #endregion Edit IssueType

        #region Export

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            // Starts false and is changed only by the ExportResult handler, so if the event is not
            // raised the export is reported as failed.
            bool exportSuccess = false;
            string ExportFilePath;
            ExportTo exto;

            try
            {
                #region Export Settings

                string format = type;
                issueTypeStoreDataManager.ReadCookies(Request, Response);
                // The export uses the full list from GetIssueTypes, not the filtered search
                // result.
                issueTypeStoreDataManager.ForExport = issueManager.GetIssueTypes();
                #region Localization for IssueType export
                // Overwrites header slots 0 to 5 with localized text, so ColumnNames must already
                // hold at least six entries.
                issueTypeStoreDataManager.ColumnNames[0] = Resources.Resource.Name;
                issueTypeStoreDataManager.ColumnNames[1] = Resources.Resource.Description;
                issueTypeStoreDataManager.ColumnNames[2] = Resources.Resource.IssueTypeUseAttachments;
                issueTypeStoreDataManager.ColumnNames[3] = Resources.Resource.IssueTypeAttSize;
                issueTypeStoreDataManager.ColumnNames[4] = Resources.Resource.IssueTypeUSer;
                issueTypeStoreDataManager.ColumnNames[5] = Resources.Resource.ID;
                #endregion Localization for IssueType export
                TariscopeExportFileManager exportManager = new TariscopeExportFileManager();
                // The handler captures exportSuccess; the JSON below reads it only after Save has
                // been awaited.
                exportManager.ExportResult += (sender, e) =>
                {
                    exportSuccess = e.Successful;
                };
                ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(format);

                #region Extencion

                // Maps the requested format to an ExportTo value; any unknown or null format falls
                // back to Excel.
                switch (format)
                {
                    case "xlsx":
                        {
                            exto = ExportTo.Excel;
                            break;
                        }

                    case "html":
                        {
                            exto = ExportTo.Html;
                            break;
                        }

                    case "csv":
                        {
                            // For CSV, ".txt" is appended to the temp path, so the file on disk
                            // ends in .txt.
                            ExportFilePath += ".txt";
                            exto = ExportTo.Csv;
                            break;
                        }

                    case "pdf":
                        {
                            exto = ExportTo.Pdf;
                            break;
                        }

                    default:
                        {
                            exto = ExportTo.Excel;
                            break;
                        }
                }

                #endregion Extencion

                // The format is set on the data manager as well as passed to Save.
                issueTypeStoreDataManager.Format = exto;
                await exportManager.Save(exto, issueTypeStoreDataManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, ("Export issues types to " + type + "."));

                // The stored path is what DownloadExport checks the requested file against.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new {result = exportSuccess, path = ExportFilePath});

                #endregion Export Settings
            }
            catch (Exception ex)
            {
                return Json(new {result = false, message = ex.Message, stackTrace = ex.StackTrace});
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_issue_types")
        {
            // The file is served only if all three checks pass: the path is non-blank, it resolves
            // inside the export folder, and it equals the path this session's last Export stored.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The file is read into memory and then deleted, so each exported file can be
                // downloaded once.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                // The download name is the filename followed by year, month, day, hour, minute and
                // second, joined with no separators or padding, then a dot and the requested type.
                return this.File(fileBytes, "application/octet-stream", string.Format("{0}_{1}{2}{3}{4}{5}{6}.{7}", filename, DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            // If any check fails, null is returned instead of a file.
            return null;
        }

        private static bool IsInExportFolder(string file)
        {
            // The export folder is taken as the directory of a new "xlsx" temp name, so this
            // relies on every format sharing that directory.
            string exportDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Managers.Managers.TempPathManager.GetTempFileName("xlsx")));
            if (string.IsNullOrEmpty(exportDir))
            {
                return false;
            }
            // A trailing separator is added before the prefix test, so a sibling folder whose name
            // starts with the same text does not match.
            string basePath = exportDir.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            // GetFullPath resolves relative and ".." segments before the ordinal (case-sensitive)
            // prefix comparison.
            string fullPath = System.IO.Path.GetFullPath(file);
            return fullPath.StartsWith(basePath, StringComparison.Ordinal);
        }

        #endregion Export
    }
}
