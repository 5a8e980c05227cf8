/*
 * Serves the admin-only page that lists all issues and exports them, keeping each user's table
 * preferences (sort column and direction, visible columns, active-only filter) in cookies through
 * the store-data manager. Each action first calls ReadCookies so the manager's state reflects the
 * current request before it is read or changed. Export writes a file to a temporary path and
 * records that path in a static set. DownloadExport serves, removes and deletes only a path found
 * in that set, so each export is handed out once.
 */
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Export;
using System;
using System.Collections.Concurrent;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using System.IO;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [Authorize(Roles = "admin")]
    public class IssueAllController : BaseManagementController
    {
        private readonly IssueManager issueManager;
        private readonly IssueAllStoreDataManager issueAllStoreDataManager;
        /// <summary>
        /// Stays false unless the export manager's ExportResult event reaches ManagerExportResult
        /// during Save; Export reports it as the success flag.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Shared across all requests and used as a set of paths awaiting download; the byte value
        /// is unused, and ordinal comparison means the client must send back the path exactly as
        /// returned.
        /// </summary>
        private static readonly ConcurrentDictionary<string, byte> exportedFiles = new(StringComparer.Ordinal);
        public IssueAllController(IssueManager issueManager, IssueAllStoreDataManager issueAllStoreDataManager)
        {
            this.issueManager = issueManager;
            this.issueAllStoreDataManager = issueAllStoreDataManager;
        }

        [HttpGet]
        [Route("Issue/All")]
        public IActionResult AllIssues()
        {
            issueAllStoreDataManager.ReadCookies(Request, Response);
            ViewBag.columnArray = issueAllStoreDataManager.GetTableColumns();
            // The active-only flag is read with "checked" passed as the default value.
            ViewBag.ActiveOnly = issueAllStoreDataManager.ReadCookie(Request, Response, nameof(ViewBag.ActiveOnly), "checked");
            return View("~/Views/Issue/AllIssues.cshtml");
        }

        [HttpGet]
        [Route("Issue/GetAllIssues")]
        public IActionResult SearchIssues(string Search)
        {
            issueAllStoreDataManager.ReadCookies(Request, Response);
            ViewBag.SortColName = issueAllStoreDataManager.SortColumnName;
            ViewBag.SortDir = issueAllStoreDataManager.IsAsc;
            ViewBag.columnArray = issueAllStoreDataManager.GetTableColumns();
            // Any non-blank cookie value means active-only; SetActive stores an empty string to
            // turn it off, which gives false here.
            var activeOnly = !string.IsNullOrWhiteSpace(issueAllStoreDataManager.ReadCookie(Request, Response, nameof(ViewBag.ActiveOnly), "checked"));
            IssuesPackageModel model = issueManager.LoadAll(activeOnly: activeOnly, forIndexView: true);
            // The search filter is applied before sorting, so sorting works only on the matching
            // issues.
            model.Issues = issueAllStoreDataManager.Sort(issueAllStoreDataManager.Search(model.Issues, Search));
            return PartialView(@"~/Views/Issue/AllIssuesTable.cshtml", model);
        }

        [HttpPost]
        [Route("Issue/All/SetSort")]
        public IActionResult SetSort(string colName)
        {
            issueAllStoreDataManager.ReadCookies(Request, Response);
            issueAllStoreDataManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [HttpPost]
        [Route("Issue/All/SetActive")]
        public IActionResult SetActive(bool check)
        {
            issueAllStoreDataManager.ReadCookies(Request, Response);
            // The cookie name here must equal nameof(ViewBag.ActiveOnly), which is what the read
            // actions use.
            issueAllStoreDataManager.WriteCookie(Response, "ActiveOnly", check ? "checked" : "");
            return Json(new { success = true });
        }

        [HttpPost]
        [Route("Issue/SetTableColumnVisability")]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // visible.ToString() stores "True" or "False". The cookie is written before
            // ReadCookies is called, and the updated column list is returned in the JSON.
            issueAllStoreDataManager.WriteCookie(Response, colName, visible.ToString());
            issueAllStoreDataManager.ReadCookies(Request, Response);
            return Json(new { success = true, columns = issueAllStoreDataManager.GetTableColumns() });
        }

        [HttpPost]
        [Route("Issue/ExportAll")]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                issueAllStoreDataManager.ReadCookies(Request, Response);
                // The export loads the same issue set as the table, honouring the active-only
                // cookie, but neither the search text nor the sort is applied to it.
                issueAllStoreDataManager.ForExport = issueManager.LoadAll(!string.IsNullOrWhiteSpace(issueAllStoreDataManager.ReadCookie(Request, Response, nameof(ViewBag.ActiveOnly), "checked")), true).Issues;
                // The localized column names must be in place before Save, which uses this manager
                // for the export.
                LocalizationForExport();
                TariscopeExportFileManager manager = new();
                // The handler is attached before Save so the success result raised during the
                // export is captured in ExportSuccess.
                manager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    // Any type other than html, csv or pdf falls into the Excel case, but the temp
                    // name is still built from the raw type string.
                    case "xlsx": default: issueAllStoreDataManager.Format = ExportTo.Excel; break;
                    case "html": issueAllStoreDataManager.Format = ExportTo.Html; break;
                    // The delimited text format gets a ".txt" suffix on the temp path, and that
                    // longer path is what is registered and returned to the client.
                    case "csv": ExportFilePath += ".txt"; issueAllStoreDataManager.Format = ExportTo.Csv; break;
                    case "pdf": issueAllStoreDataManager.Format = ExportTo.Pdf; break;
                }
                await manager.Save(issueAllStoreDataManager.Format, issueAllStoreDataManager, ExportFilePath);
                // The path is registered only after Save finishes, and even when ExportSuccess is
                // false, so the client can still request it.
                exportedFiles.TryAdd(ExportFilePath, 0);
                LogHelper.WriteStatus(User, this, $"Export all issues to {type}.");
                return Json(new { success = ExportSuccess, filePath = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Any failure, including too few ColumnNames entries, comes back as JSON with the
                // message and stack trace instead of an HTTP error.
                return Json(new { success = false, message = ex.Message, stackTrace = ex.StackTrace });
            }
        }

        [HttpGet]
        [Route("Issue/DownloadExportAll")]
        public Microsoft.AspNetCore.Mvc.FileResult DownloadExport(string file, string type, string filename = "Export_all_issue")
        {
            // TryRemove both checks that this path came from Export and consumes it, so a second
            // request for the same path takes the else branch.
            if (!string.IsNullOrWhiteSpace(file) && exportedFiles.TryRemove(file, out _))
            {
                // The bytes are read into memory first so the temp file can be deleted before the
                // response is sent.
                byte[] dataBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // The timestamp parts are not zero-padded, so a single-digit month, day, hour,
                // minute or second makes the name shorter.
                return File(dataBytes, "application/octet-stream", $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            else
            {
                return null;
            }
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Copies the result reported by the export manager into the flag that Export returns.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Overwrites the first ten header names with localized resources; their order must
            // match the column order the export writes.
            issueAllStoreDataManager.ColumnNames[0] = Resource.IssueNumber;
            issueAllStoreDataManager.ColumnNames[1] = Resource.IssueStartDate;
            issueAllStoreDataManager.ColumnNames[2] = Resource.IssueEndDate;
            issueAllStoreDataManager.ColumnNames[3] = Resource.IssueAbonentId;
            issueAllStoreDataManager.ColumnNames[4] = Resource.IssueTypeID;
            issueAllStoreDataManager.ColumnNames[5] = Resource.IssueStatus;
            issueAllStoreDataManager.ColumnNames[6] = Resource.IssueTotalMessages;
            issueAllStoreDataManager.ColumnNames[7] = Resource.IssueUnreadAbonentTotal;
            issueAllStoreDataManager.ColumnNames[8] = Resource.IssueUnreadAdminTotal;
            issueAllStoreDataManager.ColumnNames[9] = Resource.IssueTypeUSer;
        }
    }
}
