/*
 * Serves the tax list: a sorted listing that keeps its sort order in cookies, admin-only add, edit
 * and delete through static TaxesManager methods, and file export. Export and download work as a
 * pair. Export writes the table to a temp file, saves the path in the session and returns it to
 * the client. DownloadExport later sends that file once and then deletes it. Export learns whether
 * it succeeded through an event from the export manager, which sets an instance field that is read
 * after the save completes.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using DAL=QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Helpers;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using Microsoft.AspNetCore.Authorization;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    public class TaxController : BaseManagementController
    {
        /// <summary>
        /// The injected instance holds per-request sort state read from cookies, while the add,
        /// edit and delete actions use static TaxesManager members.
        /// </summary>
        private readonly TaxesManager taxesManager;
        /// <summary>
        /// Only ManagerExportResult sets this, so it stays false unless the export manager raises
        /// its result event during Save.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Export stores the last exported file path under this session key, and DownloadExport
        /// serves only a file whose path matches it.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeTaxExportFile";

        public TaxController(TaxesManager taxesManager)
        {
            this.taxesManager = taxesManager;
        }

        [Route("Taxes")]
        [HttpGet]
        public IActionResult Index()
        {
            // Cookies are read first so that SortColumnName and IsAsc hold the client's saved sort
            // before the view data and Sort use them.
            taxesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = taxesManager.SortColumnName;
            ViewBag.SortDir = taxesManager.IsAsc;
            return View(taxesManager.Sort(TaxesManager.GetTaxes().Select(x =>
                new TaxModel(x.ID, x.Code, x.ShortName, x.FullName, x.Percentage)).ToList()));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            taxesManager.ReadCookies(Request, Response);
            // ReadCookies runs first so SetSort starts from the saved state before it writes the
            // new column to the response cookies.
            taxesManager.SetSort(Response, colName);
            return Json(new { success = true });
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        public IActionResult Add()
        {
            // An ID of 0 and empty fields give a blank form, and the Edit partial view serves both
            // adding and editing.
            return PartialView("Edit", new TaxModel(0, "", "", "", 0));
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        [ValidateAntiForgeryToken]
        public IActionResult Add(TaxModel tm)
        {
            if (ModelState.IsValid)
            {
                LogHelper.WriteStatus(User, this, "Add new tax - '" + tm.ShortName + "'.");
                var item = new DAL.Tax
                {
                    ID = tm.ID,
                    Code = tm.Code,
                    ShortName = tm.ShortName,
                    FullName = tm.FullName,
                    Percentage = tm.Percentage
                };
                TaxesManager.AddTax(item);
            }
            // The redirect happens for valid and invalid models alike, and an invalid model is
            // simply not saved.
            return RedirectToAction("Index", "Tax");
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        public IActionResult Edit(int id)
        {
            var item = TaxesManager.GetTax(id);
            return PartialView("Edit", new TaxModel(item.ID, item.Code, item.ShortName, item.FullName, item.Percentage));
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        [ValidateAntiForgeryToken]
        public IActionResult Edit(TaxModel tm)
        {
            if (ModelState.IsValid)
            {
                LogHelper.WriteStatus(User, this, $"Tax (id: {tm.ID}) was edited.");
                // A null code is stored as an empty string, while Add passes the code through
                // unchanged.
                var item = new DAL.Tax
                {
                    ID = tm.ID,
                    Code = tm.Code ?? "",
                    ShortName = tm.ShortName,
                    FullName = tm.FullName,
                    Percentage = tm.Percentage
                };

                TaxesManager.EditTax(item);
            }
            return RedirectToAction("Index", "Tax");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        [ValidateAntiForgeryToken]
        public IActionResult Delete(int id)
        {
            TaxesManager.DeleteTax(id);
            LogHelper.WriteStatus(User, this, $"Tax (id: {id}) removed.");
            return RedirectToAction("Index", "Tax");
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // A new manager, not the injected one, acts as the export table: its Format is set
                // by the switch below and it is then passed to Save.
                var td = new TaxesManager();

                // The headers are written into the static TaxesManager.ColumnHeaders before Save,
                // so the exported table has localized titles.
                LocalizationForExport();

                TariscopeExportFileManager exportManager = new TariscopeExportFileManager();
                // Subscribing before Save lets ManagerExportResult record the outcome in
                // ExportSuccess, which the JSON response reads.
                exportManager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        td.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output gets ".txt" added to the temp name. Any value other than
                        // html, csv or pdf is exported as Excel.
                        ExportFilePath += ".txt";
                        td.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        td.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        td.Format = ExportTo.Excel;
                        break;
                }

                await exportManager.Save(td.Format, (ITariscopeExportTable)td, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Export taxes to " + type);
                // Saving the path in the session ties the later download to this session.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception e) { return Json(new { success = false, message = e.Message, trace = e.StackTrace }); }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {

            // Three checks must all pass: the path is not blank, it resolves inside the export
            // temp directory, and it equals the path Export saved in this session. If any check
            // fails, the action returns null instead of a file.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                // The file is deleted after it is read, so each export can be downloaded only
                // once.
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                // The date and time parts are joined without padding, so hour 1 with minute 23 and
                // hour 12 with minute 3 both give "123".
                return File(fileBytes, "application/octet-stream", $"Export_taxes_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            // The reference directory is the folder of a new temp file name for the same type.
            string exportDir = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            if (string.IsNullOrEmpty(exportDir))
                return false;
            // The trailing separator stops a sibling folder that shares the prefix, such as
            // "exports2" next to "exports", from passing the StartsWith check.
            if (!exportDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
                exportDir += Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments before the comparison, and the ordinal comparison
            // is case-sensitive.
            return Path.GetFullPath(file).StartsWith(exportDir, StringComparison.Ordinal);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        void LocalizationForExport()
        {
            // Indices 0 to 4 set the column order to ID, full name, short name, code and
            // percentage. The first column reuses the customer services ID heading.
            TaxesManager.ColumnHeaders[0] = Resource.CustomerServicesTableID;
            TaxesManager.ColumnHeaders[1] = Resource.TaxTableFullName;
            TaxesManager.ColumnHeaders[2] = Resource.TaxTableShortName;
            TaxesManager.ColumnHeaders[3] = Resource.TaxTableCode;
            TaxesManager.ColumnHeaders[4] = Resource.TaxTablePercentage;
        }

    }
}
