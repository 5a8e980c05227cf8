/*
 * Serves the web pages and JSON endpoints for customer services: listing, searching and sorting
 * them, creating and editing them, editing their fee history, importing service prices from an
 * uploaded file, and exporting the list to a file. Nearly all work is handed to three injected
 * managers, and the controller relies on state they keep between requests. The price import runs
 * as a chain of posts (LoadFile, GetPreData, SetMatch, SetDateFormat, SaveImport), and each later
 * step passes little or no data, so it depends on what earlier steps left in the import manager.
 * Export writes a file, records its path in the session, and DownloadExport later returns that
 * file only if the path matches.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;


namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Actions that change data carry an admin role check, while read-only and table-display
    /// actions carry none beyond the service filter.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    public class CustomerServicesController : BaseManagementController
    {
        /// <summary>
        /// Set by ManagerExportResult when the export manager raises its result event during Save,
        /// and then read by Export; it stays false unless that event reports success.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Session key holding the path of this session's most recent export, which DownloadExport
        /// compares against the requested file.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeCustomerServicesExportFile";

        private readonly CustomerServicesManager customerServicesManager;
        private readonly CurrencyRatesManager currencyRatesManager;
        private readonly ServicePricesImportManager servicePricesImportManager;

        public CustomerServicesController(CustomerServicesManager customerServicesManager, CurrencyRatesManager currencyRatesManager, ServicePricesImportManager servicePricesImportManager)
        {
            this.customerServicesManager = customerServicesManager;
            this.currencyRatesManager = currencyRatesManager;
            this.servicePricesImportManager = servicePricesImportManager;
        }

        [Route("Services")]
        [HttpGet]
        public IActionResult Index()
        {
            // Refreshes the manager's service list before the page renders from it.
            customerServicesManager.LoadCustomerServices();

            return View();
        }

        [Route("CustomerServices/FromFile")]
        [HttpGet]
        public IActionResult FromFile()
        {
            // Prepares the column match list that the import page shows before any file is loaded.
            servicePricesImportManager.BuildMatchList();
            return View();
        }

        [Route("CustomerServices/LoadFile")]
        [HttpPost]
        public async Task<IActionResult> LoadFile(string type, string table)
        {
            // The file type must be set before the tables are read, because GetTablesName below
            // gets only the saved path.
            servicePricesImportManager.SetFileType(type);

            var fileArray = Request.Form.Files;

            // Only the first uploaded file is used; any others are ignored.
            var file = fileArray.Count > 0 ? fileArray[0] : null;

            if (file == null)
            {
                return Json(new { success = false, });
            }

            var saveFileResult = await SaveFileToTemp(file);

            // The file is first saved to disk, and its table names are then read from that copy;
            // an empty list is reported to the client as failure.
            var loadResults = servicePricesImportManager.GetTablesName(saveFileResult);

            return Json(new { success = loadResults.Count > 0, tables = loadResults });
        }

        [Route("CustomerServices/GetPreData")]
        [HttpPost]
        public IActionResult GetPreData(string table)
        {
            // Loads the chosen table into the import manager, and column detection then works on
            // that preloaded data.
            var preFile = servicePricesImportManager.PreloadFile(table);
            var parseResult = servicePricesImportManager.TryDetectColumns();

            // A null top-left cell counts as an empty or unreadable table. The two-dimensional
            // array is serialized to a JSON string and nested inside the JSON response.
            return Json(new { success = preFile[0, 0] != null, result = JsonConvert.SerializeObject(preFile), detect = parseResult });
        }

        [Route("CustomerServices/SetMatch")]
        [HttpPost]
        public IActionResult SetMatch(string Matches)
        {
            var result = servicePricesImportManager.SetMatches(Matches);
            // Once the column matches are set, the first date found in the file is returned so the
            // user can choose a format; an empty result is shown as the resource's empty-value
            // text.
            var dateDetect = servicePricesImportManager.GetFirstDateFromFile();
            return Json(new { success = result, detectDateCell = string.IsNullOrWhiteSpace(dateDetect) ? Resource.DicEmptyValue : dateDetect });
        }

        [Route("CustomerServices/SetDateFormat")]
        [HttpPost]
        public IActionResult SetDateFormat(string DateFormat)
        {
            // Stored on the manager for use when InsertNewServicePrices parses dates during
            // SaveImport.
            servicePricesImportManager.DateFormat = DateFormat;
            return Json(new { success = true });
        }

        [Authorize(Roles = "admin")]
        [Route("CustomerServices/SaveImport")]
        [HttpPost]
        public IActionResult SaveImport(int serviceid)
        {
            // Inserts the prices gathered by the previous import steps; nothing from this request
            // is passed to it.
            servicePricesImportManager.InsertNewServicePrices();
            return RedirectToAction("Index");
        }

        [HttpGet]
        public IActionResult GetPreview()
        {
            // Reads column visibility from cookies before the column list is built, so the preview
            // reflects the user's saved layout.
            customerServicesManager.ReadCookies(Request, Response);

            ViewBag.columnArray = customerServicesManager.GetTableColumns();

            return PartialView("ServicesPreview");
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        public IActionResult AddServices()
        {
            currencyRatesManager.LoadCurrencyRates();

            ViewBag.currencys = currencyRatesManager.CurrencyRates;
            ViewBag.taxes = TaxesManager.TaxesToList();

            // Starts an empty history pool. Fee history edited before the new service is saved
            // goes there, under ServiceID 0 (see EditHistoryItem and GetHistoryTable).
            customerServicesManager.InitHistoryPool();

            ViewBag.tarifs = customerServicesManager.GetTarifsList();

            return PartialView("EditServices", new CustomerServiceModel()
            {
                CurrencyID = currencyRatesManager.MainCurrencyID,
                PeriodEvery = 1,
                Period = CustomerServicesPeriod.EveryMonth,
                IsActive = true,
                AlignToPeriod = true,
                RespectDamages = true,
                Taxes = new List<int>(),
            });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult AddServices(CustomerServiceModel csm)
        {
            // Tax checkboxes arrive as separate TAX_ form fields rather than through model
            // binding, so they are collected by hand.
            csm.Taxes = GetTaxes(Request.Form);

            customerServicesManager.AddService(csm);

            LogHelper.WriteStatus(User, this, "Added new service - '" + csm.Name + "'");

            return RedirectToAction("Index");
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        public IActionResult EditServices(int id)
        {
            currencyRatesManager.LoadCurrencyRates();

            ViewBag.currencys = currencyRatesManager.CurrencyRates;
            ViewBag.taxes = TaxesManager.TaxesToList();
            ViewBag.tarifs = customerServicesManager.GetTarifsList();

            return PartialView("EditServices", customerServicesManager.GetService(id));
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult EditServices(CustomerServiceModel csm)
        {
            csm.Taxes = GetTaxes(Request.Form);
            // A missing code is stored as an empty string.
            if (csm.Code == null)
            {
                csm.Code = "";
            }
            // The full tax id list is passed with the service, together with the ones selected.
            customerServicesManager.EditService(csm, TaxesManager.TaxesToIntList());
            LogHelper.WriteStatus(User, this, string.Format("Service (id: {0}) was edited.", csm.ID));

            return RedirectToAction("Index");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult EditHistoryItem(int ServiceID, int ID, decimal Fee, string Date)
        {
            var idx = 0;
            // Only the date part of the posted string is kept: text before the first comma, or
            // else before the first space. When neither is present, sDate stays empty and
            // ParseExact throws.
            idx = Date.IndexOf(",");
            string sDate = "";
            if (idx != -1)
            {
                sDate = Date.Substring(0, idx);
            }
            else
            {
                idx = Date.IndexOf(" ");
                if (idx != -1)
                {
                    sDate = Date.Substring(0, idx);
                }
            }

            // Day-first patterns are listed before month-first ones, so an ambiguous value is read
            // as day-first. A value with 13 in the second field fails every day-first pattern and
            // is then read by M/dd/yyyy.
            string[] s = { "d/M/yyyy", "dd/M/yyyy", "d/MM/yyyy", "dd/MM/yyyy", "M/dd/yyyy", "MM/dd/yyyy", "d.M.yyyy", "dd.M.yyyy", "d.MM.yyyy", "dd.MM.yyyy" };
            IFormatProvider culture = System.Globalization.CultureInfo.InvariantCulture;
            DateTime d = DateTime.ParseExact(sDate, s, culture, System.Globalization.DateTimeStyles.None);

            bool result = false;

            // ServiceID 0 means the service is not saved yet, so the item goes only to the
            // in-memory pool and no reload is needed.
            if (ServiceID == 0)
            {
                result = customerServicesManager.AddToHistoryPool(new CustomerServiceHistoryItemModel()
                {
                    ServiceID = ServiceID,
                    ID = ID,
                    FeeAmount = Fee,
                    FromDate = d
                }) != 0;
            }
            else
            {
                result = customerServicesManager.EditHistory(new CustomerServiceHistoryItemModel()
                {
                    ServiceID = ServiceID,
                    ID = ID,
                    FeeAmount = Fee,
                    FromDate = d
                }) != 0;

                // After a saved service's history changes, the list is reloaded so its current fee
                // shown in the table follows.
                if (result)
                {
                    customerServicesManager.LoadCustomerServices();
                }
            }

            return Json(new { success = result });
        }

        [HttpPost]
        public IActionResult GetHistoryItem(int ServiceID, int ID)
        {
            bool result = false;
            CustomerServiceHistoryItemModel history = customerServicesManager.GetHistory(ServiceID, ID);

            result = history != null;

            // The date is formatted with the server's current culture.
            return Json(new { success = result, amount = result ? history.FeeAmount : 0, date = result ? history.FromDate.ToString() : null });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteHistoryItem(int ServiceID, int ID)
        {
            bool result = customerServicesManager.DeleteHistory(ServiceID, ID);

            // Pool items (ServiceID 0) do not belong to the loaded list, so only deletes on saved
            // services trigger a reload.
            if (result && ServiceID != 0)
            {
                customerServicesManager.LoadCustomerServices();
            }

            return Json(new { success = result });
        }

        [HttpGet]
        public IActionResult GetHistoryTable(int id)
        {
            // Id 0 shows the pool of the service being created; any other id shows the stored
            // history of that service.
            return PartialView("ServiceHistoryTable", id != 0 ? customerServicesManager.GetService(id).History : customerServicesManager.HistoryPool);
        }

        [HttpGet]
        public IActionResult Search(string s)
        {
            // The search text is set before UpdateSearchPool, which rebuilds SearchPool from it.
            // Cookies are then read so columns and sort order match the user's saved choices.
            customerServicesManager.Search = s;
            customerServicesManager.UpdateSearchPool();

            customerServicesManager.ReadCookies(Request, Response);

            ViewBag.columnArray = customerServicesManager.GetTableColumns();

            ViewBag.SortColName = customerServicesManager.SortColumnName;
            ViewBag.SortDir = customerServicesManager.IsAsc;

            return PartialView("ServicesTable", customerServicesManager.Sort(customerServicesManager.SearchPool));
        }

        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // Column visibility is kept only in a response cookie, keyed by the column name.
            customerServicesManager.WriteCookie(Response, colName, visible.ToString());

            return Json(new { success = true });
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Cookies are read first so SetSort knows the current column and direction before it
            // writes the new ones.
            customerServicesManager.ReadCookies(Request, Response);
            customerServicesManager.SetSort(Response, colName);

            return Json(new { success = true });
        }

        [HttpPost]
        public IActionResult GetServiceName(int id)
        {
            string serviceName = customerServicesManager.GetServiceName(id);
            return Json(new { success = serviceName != null, name = serviceName });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult RenameService(int id, string newName)
        {
            // Success means at least one affected row was reported. The log entry below is written
            // in either case.
            bool result = customerServicesManager.RenameService(id, newName) > 0;

            if (result)
            {
                customerServicesManager.LoadCustomerServices();
            }

            LogHelper.WriteStatus(User, this, string.Format("Service (id: {0}) renamed to '{1}'.", id, newName));

            return Json(new { success = result });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteService(int id)
        {
            bool result = customerServicesManager.DeleteService(id);

            if (result)
            {
                LogHelper.WriteStatus(User, this, string.Format("Service (id: {0}) removed.", id));

                customerServicesManager.LoadCustomerServices();
            }

            return Json(new { success = result });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult GetCurrentFeeAmount(int id)
        {
            CustomerServiceModel edit = customerServicesManager.GetService(id);
            // For an unsaved service (no stored record), the fee comes from the pool: the newest
            // entry dated before now. For example, a past entry of 10 and a future entry of 20
            // give 10. An empty result becomes 0.
            decimal? sum = 0;

            if (edit != null)
            {
                sum = edit.FeeAmount;
            }
            else if (customerServicesManager.HistoryPool.Count > 0)
            {
                sum = customerServicesManager.HistoryPool.OrderByDescending(x => x.FromDate).FirstOrDefault(x => x.FromDate < DateTime.Now)?.FeeAmount;
            }

            return Json(new { success = true, sum = sum ?? 0 });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // Column, period and yes/no labels must be localized on the manager before Save
                // writes them into the file.
                LocalizationForExport();

                TariscopeExportFileManager manager = new TariscopeExportFileManager();
                manager.ExportResult += ManagerExportResult;

                // Unknown types fall through to Excel. CSV output gets an extra .txt extension on
                // the temp path.
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        customerServicesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath = ExportFilePath + ".txt";
                        customerServicesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        customerServicesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        customerServicesManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(customerServicesManager.Format, customerServicesManager, ExportFilePath);

                LogHelper.WriteStatus(User, this, "Services export to " + type + ".");

                // Records the path so that only this session's latest export can be downloaded.
                // Any exception during export is reported as success false, with no file.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception)
            {
                return Json(new { success = false });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // Three checks must all pass: the path is not blank, it resolves inside the export
            // folder, and it equals the path stored for this session. Otherwise null is returned.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The file is read into memory and then deleted, so each export can be downloaded
                // once. The download name joins the current date and time parts without zero
                // padding.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);

                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                return File(fileBytes, "application/octet-stream", string.Format("Export_services_{0}{1}{2}{3}{4}{5}.{6}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            else
            {
                return null;
            }
        }

        [NonAction]
        private List<int> GetTaxes(IFormCollection form)
        {
            List<int> result = new List<int>();

            // Each form field named TAX_ followed by a number becomes a tax id when its first
            // value is exactly "true". For example, TAX_5 posted as "true" adds 5. A suffix that
            // is not a number parses as 0.
            foreach (var prm in form.ToList().FindAll(x => x.Key.StartsWith("TAX_")))
            {
                int taxId;
                int.TryParse(prm.Key.Replace("TAX_", ""), out taxId);

                if (prm.Value[0] == "true")
                {
                    result.Add(taxId);
                }
            }

            return result;
        }

        [NonAction]
        private bool IsInExportFolder(string file, string type)
        {
            // The export folder is the directory of a fresh temp file name for this type; if none
            // is given, the current directory is used.
            var exportFolder = Path.GetDirectoryName(TempPathManager.GetTempFileName(type));
            // A trailing separator is added so a sibling folder sharing the prefix, such as
            // export2 beside export, does not match.
            var basePath = Path.GetFullPath(string.IsNullOrEmpty(exportFolder) ? Directory.GetCurrentDirectory() : exportFolder)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            // GetFullPath resolves relative segments such as .. before the prefix check, and the
            // comparison ignores case.
            var fullPath = Path.GetFullPath(file);

            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Runs during manager.Save in Export, and carries the outcome back through the
            // ExportSuccess field.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            // Uploads go into a subfolder of the system temp path, which is created on first use.
            var temp = Path.GetTempPath() + "\\TariscopeWebAdmin\\";

            if (!Directory.Exists(temp))
            {
                Directory.CreateDirectory(temp);
            }

            // Only the name part of the client's file name is kept, dropping any directories it
            // carried. FileMode.Create overwrites an earlier upload with the same name.
            var fileName = Path.GetFileName(file.FileName);

            using (var fileStream = new FileStream(temp + "\\" + fileName, FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }

            return temp + "\\" + fileName;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Index 0 holds the active label and index 1 the inactive label.
            customerServicesManager.ActionString[0] = Resource.CustomerServicesActiveYes;
            customerServicesManager.ActionString[1] = Resource.CustomerServicesActiveNo;

            // Indexes 0 to 8 set the export column headers, in the order the manager writes its
            // columns.
            customerServicesManager.ColumnHeaders[0] = Resource.CustomerServicesTableID;
            customerServicesManager.ColumnHeaders[1] = Resource.CustomerServicesTableName;
            customerServicesManager.ColumnHeaders[2] = Resource.CustomerServicesTableDescription;
            customerServicesManager.ColumnHeaders[3] = Resource.CustomerServicesTableCode;
            customerServicesManager.ColumnHeaders[4] = Resource.CustomerServicesTablePeriod;
            customerServicesManager.ColumnHeaders[5] = Resource.CustomerServicesTableTarif;
            customerServicesManager.ColumnHeaders[6] = Resource.CustomerServicesTableCurr;
            customerServicesManager.ColumnHeaders[7] = Resource.CustomerServicesTableFee;
            customerServicesManager.ColumnHeaders[8] = Resource.CustomerServicesTableActive;

            customerServicesManager.FixedTarif = Resource.FixedRate;

            // Indexes 0 to 6 set the period names, in the same order as the period headers listed
            // here.
            customerServicesManager.PeriodHeaders[0] = Resource.CustomerServicePeriod_Manual;
            customerServicesManager.PeriodHeaders[1] = Resource.CustomerServicePeriod_EveryDay;
            customerServicesManager.PeriodHeaders[2] = Resource.CustomerServicePeriod_EveryWeek;
            customerServicesManager.PeriodHeaders[3] = Resource.CustomerServicePeriod_EveryMonth;
            customerServicesManager.PeriodHeaders[4] = Resource.CustomerServicePeriod_EveryYear;
            customerServicesManager.PeriodHeaders[5] = Resource.CustomerServicePeriod_Application;
            customerServicesManager.PeriodHeaders[6] = Resource.CustomerServicePeriod_Auto;
        }
    }
}
