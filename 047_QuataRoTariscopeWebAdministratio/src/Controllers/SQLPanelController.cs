/*
 * Gives users who pass the "admindb" policy a panel to run SQL text through SQLManager, cancel it,
 * and export a single result table to CSV. Run and Export both split the posted "sql" field into
 * queries and call SetCancelationToken before Execute, which is what Cancel acts on. Export writes
 * a temp file and records its path in the session; DownloadExport serves a file only when the
 * requested path equals that value and resolves inside the temp folder, then deletes it.
 */
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.EventArgs;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [Authorize(Policy = "admindb")]
    public class SQLPanelController : BaseManagementController
    {
        private readonly SQLManager sQLManager;
        /// <summary>
        /// Session key under which Export stores the one path DownloadExport will accept.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeSQLPanelExportFile";

        public SQLPanelController(SQLManager sQLManager)
        {
            this.sQLManager = sQLManager;
        }

        [Route("SQL")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("SQL/Run")]
        [HttpPost]
        public async Task<IActionResult> Run()
        {
            var queries = sQLManager.GetQueries(Request.Form["sql"]);
            sQLManager.SetCancelationToken();
            LogHelper.WriteStatus(User, this, $"Start to execute {queries.Count} SQL queries.");
            var data = await sQLManager.Execute(queries);
            // The result is serialized to a JSON string and nested in the JSON response, so the
            // client must parse the "result" field a second time.
            return Json(new { Succeed = true, result = JsonConvert.SerializeObject(data) });
        }

        [Route("SQL/Cancel")]
        [HttpPost]
        public IActionResult Cancel()
        {
            sQLManager.Cancel();
            LogHelper.WriteStatus(User, this, "Cancel execution of SQL queries.");
            return Json(new { Succeed = true });
        }

        [Route("SQL/Export")]
        [HttpPost]
        public async Task<IActionResult> Export()
        {
            var queries = sQLManager.GetQueries(Request.Form["sql"]);
            sQLManager.SetCancelationToken();
            LogHelper.WriteStatus(User, this, $"Start to execute {queries.Count} SQL queries.");
            SQLEventArgs data = await sQLManager.Execute(queries);
            // Any message from execution aborts the export, with the restriction notice appended
            // to those messages.
            if (data.Messages.Count > 0)
                return Json(new { Succeed = false, Messages = data.Messages.Concat(new System.Collections.Generic.List<string> { Resource.SQLQueryExportRestrition }) });
            // Export continues only for exactly one result table; zero tables, or two SELECT
            // statements yielding two tables, are rejected.
            if (data.HTMLTables.Count > 1  || data.HTMLTables.Count == 0)
                return Json(new { Succeed = false, Messages = new System.Collections.Generic.List<string> { Resource.SQLQueryExportRestrition } });

            var manager = new TariscopeExportFileManager();
            // The converted table is stored on the manager, which is then handed to Save as the
            // data source.
            sQLManager.ForExport = sQLManager.ConvertToExportData(data.HTMLTables.Single());
            var exportFilePath = TempPathManager.GetTempFileName("csv");
            // ".txt" is appended after the temp name, so the saved path always ends in ".txt"
            // whatever extension the "csv" request produced.
            exportFilePath = exportFilePath + ".txt";
            await manager.Save(ExportTo.Csv, sQLManager, exportFilePath);
            LogHelper.WriteStatus(User, this, "Export SQL query result to CSV.");
            HttpContext.Session.SetString(EXPORT_FILE_KEY, exportFilePath);
            return Json(new { Succeed = true, File = exportFilePath });
        }

        [Route("SQL/DownloadExport")]
        [HttpGet]
        public FileResult DownloadExport(string file)
        {
            if (!string.IsNullOrEmpty(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                if (!IsInsideExportFolder(file))
                    return null;
                // The file is deleted once read, so it serves one download; the download name
                // joins year, month, day, hour, minute and second without padding, so month 3 adds
                // just "3".
                var stream = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                return File(stream, "application/octet-stream", $"SQL_Query_{System.DateTime.Now.Year}{System.DateTime.Now.Month}{System.DateTime.Now.Day}{System.DateTime.Now.Hour}{System.DateTime.Now.Minute}{System.DateTime.Now.Second}.csv");
            }
            return null;
        }

        /// <summary>
        /// Accepts a path only if its full form lies under the folder of a fresh temp name; the
        /// added trailing separator stops a sibling such as "/tmp/exportX" matching "/tmp/export",
        /// and GetFullPath resolves "..", so "/tmp/export/../x" becomes "/tmp/x" and is rejected.
        /// Case is ignored.
        /// </summary>
        [NonAction]
        private static bool IsInsideExportFolder(string file)
        {
            var baseDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(TempPathManager.GetTempFileName("csv")));
            if (string.IsNullOrEmpty(baseDir))
                return false;
            baseDir = System.IO.Path.TrimEndingDirectorySeparator(baseDir) + System.IO.Path.DirectorySeparatorChar;
            var fullPath = System.IO.Path.GetFullPath(file);
            return fullPath.StartsWith(baseDir, System.StringComparison.OrdinalIgnoreCase);
        }
    }
}
