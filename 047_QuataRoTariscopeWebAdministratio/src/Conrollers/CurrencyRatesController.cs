/*
 * Serves the currency rate administration pages: listing, searching, sorting, editing currency
 * records and their dated rates, fetching rates, and exporting the list to a file. Every action
 * delegates to the injected CurrencyRatesManager, which holds the loaded records, the search pool,
 * the sort state, the export format and the column headers between calls. Actions that change
 * records carry the admin role check, write a status line through LogHelper, and usually reload
 * the list through LoadCurrencyRates. Sort state is read from and written to cookies. Export
 * writes a temp file and stores its path in session, and DownloadExport serves only that path and
 * then deletes it.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Linq;
using Microsoft.AspNetCore.Authorization;
using Resource = QuataRo.Tariscope.WebAdministration.Resources.Resource;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Export;
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// The filter instance is resolved from the dependency injection container and runs around
    /// every action of this controller.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    public class CurrencyRatesController : BaseManagementController
    {
        private readonly CurrencyRatesManager currencyRatesManager;
        /// <summary>
        /// Hides a base member of the same name. It starts false on each controller instance and is
        /// set only by ManagerExportResult while the export runs.
        /// </summary>
        private new bool ExportSuccess;
        /// <summary>
        /// Session key that ties a download to the file the same session exported.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeCurrencyRatesExportFile";

        public CurrencyRatesController(CurrencyRatesManager currencyRatesManager)
        {
            this.currencyRatesManager = currencyRatesManager;
        }

        [Route("CurrencyRates")]
        [HttpGet]
        public IActionResult Index()
        {
            // Reloads before rendering so the page reflects the stored data.
            this.currencyRatesManager.LoadCurrencyRates();
            return View();
        }

        [HttpGet]
        public IActionResult Search(string search)
        {
            this.currencyRatesManager.Search = search;
            this.currencyRatesManager.SearchCurrencyRates();
            // Cookies are read before Sort and the ViewBag values so the restored column and
            // direction apply to this result.
            this.currencyRatesManager.ReadCookies(this.Request, this.Response);
            // The partial table uses these to show the active sort column and direction.
            this.ViewBag.SortColName = this.currencyRatesManager.SortColumnName;
            this.ViewBag.SortDir = this.currencyRatesManager.IsAsc;
            return this.PartialView("CurrencyTable", this.currencyRatesManager.Sort(this.currencyRatesManager.SearchPool));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Loads the current sort state from the request before SetSort writes the new state to
            // the response.
            this.currencyRatesManager.ReadCookies(this.Request, this.Response);
            this.currencyRatesManager.SetSort(this.Response, colName);
            return Json(new { status = true });
        }

        [HttpGet]
        public IActionResult GetCurrencyRates()
        {
            return this.PartialView("CurrencyRates");
        }

        [HttpGet]
        public IActionResult GetCurrencyRatesTable(int id)
        {
            // The partial receives only the Rates collection of the currency, not the currency
            // record itself.
            return this.PartialView("CurrencyRatesTable", this.currencyRatesManager.GetCurrencyRate(id).Rates);
        }

        [Authorize(Roles ="admin")]
        [HttpPost]
        public IActionResult Add(int id, string name)
        {
            // An id of 0 means a new currency; any other id renames an existing one.
            if(id == 0)
            {
                LogHelper.WriteStatus(this.User, this, $"Add new currency rate - '{name}'.");
                this.currencyRatesManager.AddCurrencyRate(name);
            }
            else
            {
                CurrencyRateModel FillModel = this.currencyRatesManager.GetCurrencyRate(id);
                // Saves only when the name actually changed, but the edit is logged either way.
                if(FillModel.Name != name)
                {
                    FillModel.Name = name;
                    this.currencyRatesManager.SaveCurrencyRate(FillModel);
                }
                LogHelper.WriteStatus(this.User, this, $"Currency rate (id: {FillModel.ID}) was edited.");
            }
            this.currencyRatesManager.LoadCurrencyRates();
            return View("Index");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult AddRate(int ID, int CurrencyID, decimal Rate, string RecDate)
        {
            try
            {
                // The client sends the literal "undefined" when no date was picked, which becomes
                // the current time. An unparsable date throws and is answered by the catch below
                // with status false and the message.
                DateTime date = RecDate == "undefined"? DateTime.Now: Convert.ToDateTime(RecDate);
                bool Add;
                if(ID == 0)
                {
                    // A positive return from AddRate counts as success.
                    Add = this.currencyRatesManager.AddRate(CurrencyID, Rate, date) > 0;
                }
                else
                {
                    RateModel rate = this.currencyRatesManager.GetRate(ID, CurrencyID);
                    rate.Rate = Rate;
                    // When editing without a date, the existing RecDate is kept.
                    if (RecDate != "undefined")
                        rate.RecDate = date;
                    Add = this.currencyRatesManager.SaveRate(rate);
                }
                // Status is logged whether or not the add or save succeeded, but the list is
                // reloaded only on success.
                if (Add) this.currencyRatesManager.LoadCurrencyRates();
                LogHelper.WriteStatus(this.User, this, $"Add rate for currency rate (id: {ID}).");
                return Json(new { status = Add});
            }
            catch(Exception e)
            {
                return Json(new { status = false, detail = e.Message });
            }
        }


        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Delete(int id)
        {
            this.currencyRatesManager.DeleteCurrencyRate(id);
            LogHelper.WriteStatus(this.User, this, $"Currency rate (id: {id}) removed.");
            // Returns the full Index view rather than a JSON status.
            return View("Index");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult DeleteRate(int id)
        {
            bool status = this.currencyRatesManager.DeleteRate(id);
            // Logging and reloading happen only when the manager reports the deletion succeeded.
            if(status)
            {
                LogHelper.WriteStatus(this.User, this, $"Rate (id: {id}) removed.");
                this.currencyRatesManager.LoadCurrencyRates();
            }
            return Json(new { status = status});
        }

        [Authorize(Roles = "admin")]
        [HttpGet]
        public IActionResult Edit(int id)
        {
            return this.PartialView("CurrencyEdit", this.currencyRatesManager.GetCurrencyRate(id));
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Edit(CurrencyRateModel crm)
        {
            this.currencyRatesManager.SaveCurrencyRate(crm);
            LogHelper.WriteStatus(this.User, this, $"Currency rate (id: {crm.ID}) was edited.");
            // Redirecting makes Index run again, which reloads the list.
            return this.RedirectToAction("Index");
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SetupMain(int id)
        {
            // Short-circuits: if id is already the main currency, SetupMainCurrency is not called
            // and the result is false.
            bool Setup = this.currencyRatesManager.MainCurrencyID != id && this.currencyRatesManager.SetupMainCurrency(id) == (int)CurrencyRatesManager.Setup.DBActionOK;
            if (Setup)
            {
                LogHelper.WriteStatus(this.User, this, $"New main currency rate (id: {id}).");
                this.currencyRatesManager.LoadCurrencyRates();
            }
            return Json(new { status = Setup });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult UpdateRate(int id)
        {
            bool status = false;
            // The form field "type" chooses the update mode; a number matching no named case falls
            // to default, which updates for the current time.
            switch (int.Parse(this.Request.Form["type"]))
            {
                case (int)CurrencyRatesManager.UpdateRateType.Period:
                    // from to
                    DateTime DateStart = DateTime.Parse(this.Request.Form["from"]);
                    DateTime DateEnd = DateTime.Parse((this.Request.Form["to"]));
                    // The end is clamped to now so no future days are requested.
                    if (DateEnd > DateTime.Now) 
                        DateEnd = DateTime.Now;
                    System.Collections.Generic.List<bool> results = new System.Collections.Generic.List<bool>();
                    // Inclusive, one call per day; a range from the 1st to the 3rd makes three
                    // calls. If the start is after the end, no call is made and status stays
                    // false.
                    while (DateStart <= DateEnd)
                    {
                        results.Add(this.currencyRatesManager.UpdateCurrencyRate(id, DateStart));
                        DateStart = DateStart.AddDays(1);
                    }
                    // The period counts as updated if at least one day succeeded.
                    status = results.Any(x => x);
                    break;
                case (int)CurrencyRatesManager.UpdateRateType.Day:
                    // date
                    DateTime date = DateTime.Parse(this.Request.Form["day"]);
                    // A future date returns false without calling the manager.
                    status = date > DateTime.Now ? false : this.currencyRatesManager.UpdateCurrencyRate(id, date);
                    break;
                // The empty Now label stacks onto default, so both update for the current time.
                case (int)CurrencyRatesManager.UpdateRateType.Now:
                    // now
                default: 
                    status = this.currencyRatesManager.UpdateCurrencyRate(id, DateTime.Now); break;
            }
            if (status)
            {
                LogHelper.WriteStatus(this.User, this, $"Updated rate for the urrency (id: {id}).");
                this.currencyRatesManager.LoadCurrencyRates();
            }
            return Json(new { status = status });
        }

        [HttpPost]
        public JsonResult GetCurrencyRateName(int id)
        {
            return Json(new { status = true, name = this.currencyRatesManager.GetCurrencyRateName(id) });
        }

        [HttpPost]
        public JsonResult IsUniqueCurrencyRateName(string name)
        {
            // A blank or whitespace name is reported as not unique without querying the manager.
            return Json(new { status = true, isUnique = !string.IsNullOrWhiteSpace(name) ? this.currencyRatesManager.IsUniqueCurrencyRateName(name) : false });
        }

        [HttpPost]
        public JsonResult GetMainCurrencyRateName()
        {
            return Json(new { status = true, name = this.currencyRatesManager.GetMainCurrencyRateName() });
        }

        [HttpPost]
        public JsonResult GetRate(int id, int currencyId)
        {
            RateModel rate = this.currencyRatesManager.GetRate(id, currencyId);
            // RecDate is formatted with the server's current culture.
            return Json(new { status = true, rate = rate.Rate, recDate = rate.RecDate.ToString() });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                // The exporter is given localized column headers before the file is written.
                LocalizationForExport();
                TariscopeExportFileManager tefm = new TariscopeExportFileManager();
                // The event result, not the Save call, decides the status returned below.
                tefm.ExportResult += new EventHandler<ExportResultEventArgs>(ManagerExportResult);
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        this.currencyRatesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output gets a .txt suffix, and that suffixed path is what is
                        // returned and stored in session.
                        ExportFilePath += ".txt";
                        this.currencyRatesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        this.currencyRatesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // "xlsx" and any unrecognized type both export to Excel.
                    default:
                        this.currencyRatesManager.Format = ExportTo.Excel;
                        break;
                }
                await tefm.Save(this.currencyRatesManager.Format, this.currencyRatesManager, ExportFilePath);

                LogHelper.WriteStatus(this.User, this, $"Export currency rates to {type}.");
                // Stored so DownloadExport can refuse any path other than the one this session
                // produced.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { status = this.ExportSuccess, filePath = ExportFilePath });
            }
            catch (Exception e)
            {
                // The status here is whatever the event set before the exception, false if it
                // never fired.
                return Json(new { status = this.ExportSuccess, failMessage = e.Message, stackMessage = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // Three checks must all pass: the path is not blank, it resolves inside the temp
            // folder, and it equals the path saved in session by Export.
            if (!string.IsNullOrWhiteSpace(file) && IsInTempFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The bytes are read into memory first so the file can be deleted before the
                // response is sent, which makes each export downloadable once.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // Date parts are not zero-padded, so month 3 and day 5 give "35" rather than
                // "0305".
                return File(fileBytes, "application/octet-stream", $"Export_currency_rate_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            // When any check fails, null is returned instead of a file.
            return null;
        }

        [NonAction]
        private static bool IsInTempFolder(string file, string type)
        {
            // The temp folder is taken from the directory of a fresh temp file name for the same
            // type.
            string baseDir = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            if (string.IsNullOrEmpty(baseDir))
                return false;
            // A trailing separator keeps a sibling folder whose name starts with the same text
            // from passing the prefix test.
            if (!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
                baseDir += Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(file);
            // The prefix test ignores case.
            return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            this.ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Writes indexes 0 through 4, so ColumnHeaders must already hold at least five
            // entries. The ID column reuses the CustomerServicesTableID resource.
            this.currencyRatesManager.ColumnHeaders[0] = Resource.CustomerServicesTableID;
            this.currencyRatesManager.ColumnHeaders[1] = Resource.CurrencyRateTableName;
            this.currencyRatesManager.ColumnHeaders[2] = Resource.CurrencyRateTableDesc;
            this.currencyRatesManager.ColumnHeaders[3] = Resource.CurrencyRateTableCode;
            this.currencyRatesManager.ColumnHeaders[4] = Resource.CurrencyRateTableCRate;
        }
    }
}
