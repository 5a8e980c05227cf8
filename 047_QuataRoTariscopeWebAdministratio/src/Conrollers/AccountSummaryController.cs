/*
 * Serves the subscriber account summary pages and their AJAX calls. It covers browsing subscribers
 * by department tree or search, month-level charging, recharging and clearing with progress
 * polling, and per-subscriber charges, payments and invoices. It also runs a step-by-step import
 * of one-time service charges and exports the subscriber list to a file for download. For
 * non-admin users, each filtered call deserializes the user's AllowedNodes or AllowedDepartments
 * JSON into an ID-to-flag dictionary and passes it to AccountsSummaryManager. Admins pass null
 * with isAdmin set. Progress from the manager's AbonentProcessed event is stored per user email in
 * a static dictionary, which GetMonthActionStatus reads and ResetMountStatusData zeroes.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using Microsoft.AspNetCore.Identity;
using QuataRo.Tariscope.WebAdministration.AD;
using QuataRo.Tariscope.WebAdministration.Resources;
using System.Resources;
using Newtonsoft.Json;


namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Every action must pass these filters and the "adminandcomp" policy; LockedPeriod and
    /// UnLockedPeriod also carry an admin-role requirement, and both attributes must be satisfied.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(LicenseProviderOnly))]
    [Authorize(Policy = "adminandcomp")]
    public class AccountSummaryController : BaseManagementController
    {

        private readonly UserManager<TariscopeUser> userManager;
        private readonly AccountsSummaryManager accountsSummaryManager;
        /// <summary>
        /// Set only by ManagerExportResult when the export manager raises ExportResult during Save,
        /// and read right after Save; if the event does not fire in this request it keeps its
        /// default false.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// The constructor overwrites this with the injected instance, so the import steps
        /// (LoadFile, GetPreData, SetMatch, SetDateFormat, SaveImport) share their state only
        /// through whatever instance the container supplies.
        /// </summary>
        private readonly AccountsImportManager accountsImportManager = new AccountsImportManager();

        public AccountSummaryController(UserManager<TariscopeUser> userManager, AccountsSummaryManager accountsSummaryManager, AccountsImportManager accountsImportManager)
        {
            this.accountsSummaryManager = accountsSummaryManager;
            this.userManager = userManager;
            this.accountsImportManager = accountsImportManager;
            // Subscribing here means every progress event the manager raises during a month action
            // updates the shared DataStore for the calling user.
            this.accountsSummaryManager.AbonentProcessed += AccountsSummaryManagerAbonentProcessed;
            // DataStore is static and shared by all controller instances, so its lazy creation is
            // guarded by the same lock used for every read and write.
            lock (DataStoreLock)
            {
                if (DataStore == null)
                {
                    DataStore = new Dictionary<string, object>();
                }
            }
        }

        [Route("AccountSummary")]
        [HttpGet]
        public IActionResult Index()
        {
            // Loads column-visibility settings from cookies so GetTableColumns reflects the user's
            // choices.
            accountsSummaryManager.ReadCookies(Request, Response);

            ViewBag.columnArray = accountsSummaryManager.GetTableColumns();

            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);

            ViewBag.ActiveOnly = accountsSummaryManager.LoadActiveOnly;

            // Storing any value in an ASP.NET Core session makes it persist and issue its session
            // cookie; the one-byte "init" entry serves only that purpose here.
            HttpContext.Session.Set("init", new byte[1]);
            return View();
        }

        [HttpGet]
        public IActionResult Index1()
        {
            // Same preparation as Index, but ViewBag does not survive a redirect, so Index
            // rebuilds it; SaveImport lands here after an import.
            accountsSummaryManager.ReadCookies(Request, Response);

            ViewBag.columnArray = accountsSummaryManager.GetTableColumns();

            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);

            ViewBag.ActiveOnly = accountsSummaryManager.LoadActiveOnly;

            HttpContext.Session.Set("init", new byte[1]);
            return RedirectToAction("Index");
        }

        [Route("AccountSummary/GetRoot")]
        [HttpGet]
        public async Task<IActionResult> GetRootDepartments()
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");

            // Root departments are filtered by AllowedNodes, while subscriber and month actions
            // use AllowedDepartments; a missing value is replaced by an empty string before
            // deserializing.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "");
            accountsSummaryManager.ReadCookies(Request, Response);
            ViewBag.columnArray = accountsSummaryManager.GetTableColumns();
            return PartialView("AbonentsTable", accountsSummaryManager.GetRootDepartments(isAdmin, allowed));
        }

        [Route("AccountSummary/GetDepartments/{id}")]
        [HttpPost]
        public IActionResult GetDepartments(int ID)
        {
            accountsSummaryManager.ReadCookies(Request, Response);
            // Returns child departments of ID together with the current column set, so the client
            // can render rows with matching columns.
            return Json(new { state = true, data = accountsSummaryManager.GetDepartments(ID), columns = accountsSummaryManager.GetTableColumns() });
        }

        [Route("AccountSummary/GetAbonents/{id}")]
        [HttpPost]
        public async Task<IActionResult> GetAbonents(int ID, int Skip, int Load)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Skip and Load page the subscribers of department ID; the active-only flag is read
            // from the request before the query so it applies to this page.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");

            accountsSummaryManager.ReadCookies(Request, Response);
            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);
            return Json(new { state = true, data = accountsSummaryManager.GetAbonents(ID, Skip, Load, isAdmin, allowed), columns = accountsSummaryManager.GetTableColumns() });
        }

        [Route("AccountSummary/GetNodes")]
        [HttpPost]
        public async Task<IActionResult> GetNodes()
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedNodes ?? "");

            // allNodes tells the client whether the list is unrestricted, which is true only for
            // admins.
            return Json(new { state = true, data = accountsSummaryManager.GetNodes(isAdmin, allowed), allNodes = isAdmin });
        }

        [Route("AccountSummary/ChargeMonth/{YearNumber:int}/{MonthNumber:int}/{NodeID:int}")]
        [HttpPost]
        public async Task<IActionResult> ChargeMonth(int YearNumber, int MonthNumber, int NodeID)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Charges a whole month for the node, limited to the caller's allowed departments, and
            // logs the action after the manager finishes.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");

            await accountsSummaryManager.ChargeMonth(YearNumber, MonthNumber, NodeID, isAdmin, allowed);

            LogHelper.WriteStatus(User, this, string.Format("Charge month, Year: {0}, Month: {1}, NodeID: {2}", YearNumber, MonthNumber, NodeID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/ReChargeMonth/{YearNumber:int}/{MonthNumber:int}/{NodeID:int}")]
        [HttpPost]
        public async Task<IActionResult> ReChargeMonth(int YearNumber, int MonthNumber, int NodeID, bool ChargeServices)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // ChargeServices comes from the request here and is forwarded to the manager along
            // with the period, node and access filter.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");

            await accountsSummaryManager.RechargeMonth(YearNumber, MonthNumber, NodeID, ChargeServices, isAdmin, allowed);

            LogHelper.WriteStatus(User, this, string.Format("Recharge month, Year: {0}, Month: {1}, NodeID: {2}", YearNumber, MonthNumber, NodeID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/CleanMonthForAll/{YearNumber:int}/{MonthNumber:int}/{NodeID:int}")]
        [HttpPost]
        public async Task<IActionResult> CleanMonth(int YearNumber, int MonthNumber, int NodeID)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Clears the month for every subscriber in the node the caller may access; progress
            // reaches the client through GetMonthActionStatus.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");

            await accountsSummaryManager.ClearMonth(YearNumber, MonthNumber, NodeID, isAdmin, allowed);

            LogHelper.WriteStatus(User, this, string.Format("Clear month, Year: {0}, Month: {1}, NodeID: {2}", YearNumber, MonthNumber, NodeID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/CleanInvoicesForAll/{YearNumber:int}/{MonthNumber:int}/{NodeID:int}")]
        [HttpPost]
        public async Task<IActionResult> CleanInvoices(int YearNumber, int MonthNumber, int NodeID)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Removes invoices for the month across the node within the caller's allowed
            // departments.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");

            await accountsSummaryManager.ClearInvoicesForAll(YearNumber, MonthNumber, NodeID, isAdmin, allowed);

            LogHelper.WriteStatus(User, this, string.Format("Clear invoices for month, Year: {0}, Month: {1}, NodeID: {2}", YearNumber, MonthNumber, NodeID));

            return Json(new { state = true });
        }

        /// <summary>
        /// Holds two int entries per user, keyed by the email plus "Total" and the email plus
        /// "Count", shared across all requests; access it only under DataStoreLock.
        /// </summary>
        private static Dictionary<string, object> DataStore;

        private static readonly object DataStoreLock = new object();

        /// <summary>
        /// Used as a concurrent set of export file paths issued by Export; the byte value carries
        /// no meaning, and DownloadExport serves only paths found here.
        /// </summary>
        private static readonly ConcurrentDictionary<string, byte> IssuedExportFiles = new ConcurrentDictionary<string, byte>();

        [Route("AccountSummary/GetMonthActionStatus")]
        [HttpPost]
        public async Task<IActionResult> GetMonthActionStatus()
        {
            var user = await userManager.GetUserAsync(User);

            // The user's Total and Count keys must already exist, created by ResetMountStatusData
            // or a progress event, before polling.
            int total, count;
            lock (DataStoreLock)
            {
                total = (int)DataStore[user.Email + "Total"];
                count = (int)DataStore[user.Email + "Count"];
            }
            // A zero total means nothing has been reported yet, so it returns not-done with 0
            // percent and avoids dividing by zero.
            if (total == 0) return Json(new { state = false, total, count, percent = 0 });
            // Integer division truncates: count 37 of total 150 gives 3700 / 150 = 24 percent, and
            // state becomes true only when count equals total.
            return Json(new { state = count == total, total, count, percent = count * 100 / total });
        }

        [Route("AccountSummary/ResetMountStatusData")]
        [HttpPost]
        public async Task<IActionResult> ResetMountStatusData()
        {
            var user = await userManager.GetUserAsync(User);
            lock (DataStoreLock)
            {
                try
                {
                    // Zeroing both counters makes the next poll report not-done at 0 percent until
                    // the manager reports progress.
                    DataStore[user.Email + "Total"] = 0;
                    DataStore[user.Email + "Count"] = 0;
                }
                catch
                {
                    DataStore.Add(user.Email + "Total", 0);
                    DataStore.Add(user.Email + "Count", 0);
                }
            }
            return Json(new { state = true });
        }

        [Route("AccountSummary/GetAbonentsSearchTable")]
        [HttpGet]
        public async Task<IActionResult> GetAbonentsSearchTable(string search)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Builds the flat, treeless table shell; ViewBag.Count holds the total number of
            // matches so the client can page through GetAbonentsSearch.
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            ViewBag.Search = search;
            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);
            ViewBag.Count = accountsSummaryManager.GetAbonentsSearchCount(search, isAdmin, allowed);
            accountsSummaryManager.ReadCookies(Request, Response);
            ViewBag.columnArray = accountsSummaryManager.GetTableColumns();

            return PartialView("AbonentsTableNoTree");
        }

        [Route("AccountSummary/GetAbonentsSearch/")]
        [HttpPost]
        public async Task<IActionResult> GetAbonentsSearch(string Search, int Skip, int Load)
        {
            var user = await userManager.GetUserAsync(User);
            bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            accountsSummaryManager.ReadCookies(Request, Response);
            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);

            // Uses the search-string overload of GetAbonents, paged by Skip and Load, with the
            // same access filter and active-only flag as the tree view.
            return Json(new { state = true, data = accountsSummaryManager.GetAbonents(Search, Skip, Load, isAdmin, allowed), columns = accountsSummaryManager.GetTableColumns() });
        }

        [Route("AccountSummary/LoadBalances/")]
        [HttpPost]
        public IActionResult GetAbonentsSearch(string IDs)
        {
            // IDs is passed to the manager as the raw request string, and the balances come back
            // for the rows the client already shows.
            return Json(new { state = true, data = accountsSummaryManager.GetBalances(IDs) });
        }

        [HttpPost]
        public IActionResult SetTableColumnVisability(string colName, bool visible)
        {
            // The cookie name is the column name and its value is bool.ToString(), so hiding a
            // column stores "False".
            accountsSummaryManager.WriteCookie(Response, colName, visible.ToString());
            accountsSummaryManager.ReadCookies(Request, Response);

            return Json(new { state = true });
        }

        [HttpPost]
        public IActionResult SetActiveOnly(bool value)
        {
            // Persists the flag for later requests and also sets it on the manager for any use in
            // this request.
            accountsSummaryManager.WriteCookie(Response, "LoadActiveOnly", value.ToString());
            accountsSummaryManager.LoadActiveOnly = value;
            return Json(new { state = true });
        }

        [Route("AccountSummary/GetSummary/{ID}")]
        [HttpGet]
        public IActionResult GetSummary(int id)
        {
            // The lock state is checked against the current time, not a period chosen by the user.
            ViewBag.Locked = accountsSummaryManager.IsLockedPeriod(DateTime.Now);

            return PartialView("AccountSummary", accountsSummaryManager.GetAbonent(id));
        }

        [Route("AccountSummary/GetAccountSummary/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult GetAccountSummary(int ID, int Year, int Month)
        {
            var model = accountsSummaryManager.GetAccountSummary(ID, Year, Month);
            // state is false when the manager finds no summary for that subscriber and month.
            return Json(new { state = model != null, data = model });
        }

        [Route("AccountSummary/GetMonthSummaryCharges/{ID}/{Year}/{Month}")]
        [HttpGet]
        public IActionResult GetMonthSummaryCharges(int ID, int Year, int Month)
        {
            return PartialView("MonthSummaryChargesTable", accountsSummaryManager.SummaryCharges(ID, Year, Month));
        }

        [Route("AccountSummary/GetMonthDetails/{ID}/{Year}/{Month}")]
        [HttpGet]
        public IActionResult GetMonthDetails(int ID, int Year, int Month)
        {
            return PartialView("MonthDetailsTable", accountsSummaryManager.MonthDetails(ID, Year, Month));
        }


        [Route("AccountSummary/OneTimeServiceImport")]
        [HttpGet]
        public IActionResult OneTimeServiceImport()
        {
            var serv = new Service();
            // Supplies service names and IDs for the service picker used in the final import step.
            ViewBag.Services = serv.GetServiceNameID();
            return View();
        }

        [Route("AccountSummary/LoadFile")]
        [HttpPost]
        public async Task<IActionResult> LoadFile(string type, string table)
        {
            // The file type must be set before parsing so the manager reads the uploaded file in
            // the right format.
            accountsImportManager.SetFileType(type);
            var file = Request.Form.Files[0];
            if (file == null) return Json(new { state = false });
            // The saved temp path is handed to the import manager, which returns the table or
            // sheet names found; state is true only when at least one was found.
            List<string> list = accountsImportManager.GetTablesName(await SaveFileToTemp(file));
            return Json(new { state = list.Count > 0, data = list });
        }

        [Route("AccountSummary/GetPreData")]
        [HttpPost]
        public IActionResult GetPreData(string table)
        {
            // The preview is a two-dimensional array; a null first cell is taken as an empty
            // preview, and the grid is serialized to a JSON string inside the JSON response.
            var result = accountsImportManager.PreloadFile(table);

            // Suggested column mapping sent to the client so the user can confirm or change it in
            // SetMatch.
            var columns = accountsImportManager.TryDetectColumns();

            return Json(new { state = null != result[0, 0], data = JsonConvert.SerializeObject(result), useColumns = columns });
        }

        [Route("AccountSummary/SetMatch")]
        [HttpPost]
        public IActionResult SetMatch(string Matches)
        {
            bool result = accountsImportManager.SetMatches(Matches);
            // Shows the first date read from the file so the user can pick a matching DateFormat;
            // a blank value is replaced by the localized empty-value text.
            string date = accountsImportManager.GetFirstDateFromFile();

            return Json(new { state = result, date = string.IsNullOrWhiteSpace(date) ? Resource.DicEmptyValue : date });
        }

        [Route("AccountSummary/SetDateFormat")]
        [HttpPost]
        public IActionResult SetDateFormat(string DateFormat)
        {
            // The format stays on the import manager and is used when SaveImport converts the
            // dates.
            accountsImportManager.DateFormat = DateFormat;

            var serv = new Service();
            ViewBag.Services = serv.GetServiceNameID();

            return Json(new { state = true });
        }

        [Route("AccountSummary/SaveImport")]
        [HttpPost]
        public IActionResult SaveImport(int serviceid)
        {

            // Writes the imported rows as charges of service serviceid, then returns through
            // Index1 to the main page.
            accountsImportManager.SaveOneTimeServiceCharging(serviceid);

            accountsSummaryManager.ReadCookies(Request, Response);
            ViewBag.columnArray = accountsSummaryManager.GetTableColumns();

            accountsSummaryManager.LoadActiveOnlyParam(Request, Response);

            ViewBag.ActiveOnly = accountsSummaryManager.LoadActiveOnly;

            return RedirectToAction("Index1");
        }




        [Route("AccountSummary/GetCallsAndTraffic/{ID}/{Year}/{Month}")]
        [HttpGet]
        public IActionResult GetCallsAndTraffic(int ID, int Year, int Month)
        {
            var manager = new CategoriesManager();
            // Category ID-to-name map for the view; ToDictionary throws if two categories share an
            // ID.
            ViewBag.Categories = manager.LoadAllCategories().Select(item => new { key = item.ID, value = item.Name }).ToDictionary(x => x.key, x => x.value);

            return PartialView("CallsAndTrafficUsed", accountsSummaryManager.CallsTraficUsed(ID, Year, Month));
        }

        [Route("AccountSummary/IsLockedPeriod/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult IsLockedPeriod(int ID, int Year, int Month)
        {
            // The period is the first day of the given month, so a Month outside 1–12 makes the
            // DateTime constructor throw ArgumentOutOfRangeException.
            return Json(new { state = true, result = accountsSummaryManager.IsLockedPeriod(new DateTime(Year, Month, 1)) });
        }

        [Authorize(Roles = "admin")]
        [Route("AccountSummary/LockedPeriod/{Year}/{Month}")]
        [HttpPost]
        public IActionResult LockedPeriod(int Year, int Month)
        {
            // Locks the month starting on its first day; only users in the admin role reach this.
            accountsSummaryManager.LockMonth(new DateTime(Year, Month, 1));

            LogHelper.WriteStatus(User, this, string.Format("Lock period: {0}, Month: {1}.", Year, Month));

            return Json(new { state = true });
        }

        [Authorize(Roles = "admin")]
        [Route("AccountSummary/UnLockedPeriod")]
        [HttpPost]
        public IActionResult UnLockedPeriod()
        {
            // Takes no period, so the manager decides which lock is lifted.
            accountsSummaryManager.UnLockMonth();

            LogHelper.WriteStatus(User, this, "Unlock period.");

            return Json(new { state = true });
        }

        [Route("AccountSummary/RechargeMonthAbonent/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult RechargeMonth(int ID, int Year, int Month)
        {
            // Recharges one subscriber's month with the fourth argument fixed at true, whereas the
            // node-level ReChargeMonth takes that flag from the request.
            accountsSummaryManager.RechargeMonth(ID, Year, Month, true);

            LogHelper.WriteStatus(User, this, string.Format("Recharge month, Year: {0}, Month: {1}, AbonentID: {2}", Year, Month, ID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/ChargeServices/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult ChargeServices(int ID, int Year, int Month)
        {
            // Charges only the periodic services for the subscriber and month.
            accountsSummaryManager.ChargePeriodicServices(ID, Year, Month);

            LogHelper.WriteStatus(User, this, string.Format("Charge month, Year: {0}, Month: {1}, AbonentID: {2}", Year, Month, ID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/GetDNs/{ID}")]
        [HttpPost]
        public IActionResult GetDNs(int ID)
        {
            return Json(new { state = true, data = accountsSummaryManager.GetAbonentsDNs(ID) });
        }

        [Route("AccountSummary/GetCustomServices")]
        [HttpGet]
        public IActionResult GetCustomServicesTable(int ID)
        {
            // The ID parameter is not passed on; the list of custom services is the same for every
            // subscriber.
            return PartialView("CustomServicesTable", accountsSummaryManager.GetCustomServices());
        }

        [Route("AccountSummary/ChargeCustomService/{ID}/{ServiceID}")]
        [HttpPost]
        public IActionResult ChargeCustomService(int ID, int ServiceID, int dnid, decimal cost, int count, string dt, string description)
        {
            // dt is parsed with the server's current culture, so an unparsable or missing date
            // throws before anything is charged; a null description is stored as an empty string.
            accountsSummaryManager.AddCustomService(ID, ServiceID, dnid, cost, count, DateTime.Parse(dt), description ?? "");

            LogHelper.WriteStatus(User, this, string.Format("Charged custom service for abonent id = {0}, Service description = '{1}'.", ID, description));

            return Json(new { state = true });
        }

        [Route("AccountSummary/GetBanks")]
        [HttpPost]
        public IActionResult GetBanksFromDict()
        {
            var dictionaryManager = new DictionaryManager();
            // All dictionaries are loaded first, and only the "Bank" entries are returned for the
            // payment form.
            dictionaryManager.LoadDictionaries();
            return Json(new { state = true, data = dictionaryManager.GetValues("Bank") });
        }

        [Route("AccountSummary/AddPay/{ID}")]
        [HttpPost]
        public IActionResult AddPayment(int ID, decimal cost, string dt, int type, string description, string bank)
        {
            // The payment date is parsed like in ChargeCustomService; description and bank are
            // passed as given, without null replacement.
            accountsSummaryManager.AddPayment(ID, cost, DateTime.Parse(dt), type, description, bank);
            LogHelper.WriteStatus(User, this, string.Format("Add payment for abonent id = {0}.", ID));
            return Json(new { state = true });
        }


        [Route("AccountSummary/EditPay/{Abonent}/{ID}")]
        [HttpPost]
        public IActionResult EditPayment(int Abonent, int ID, decimal cost, int type, string description, string bank)
        {
            // Abonent identifies the subscriber and ID the payment record; the payment date is not
            // editable through this call.
            accountsSummaryManager.EditPayment(Abonent, ID, cost, type, description, bank);
            LogHelper.WriteStatus(User, this, string.Format("Edit payment, payment id = {0}, abonent id = {1}.", ID, Abonent));
            return Json(new { state = true });
        }


        [Route("AccountSummary/CleanMonth/{ID}/{Year}/{Month}/{Mode}")]
        [HttpPost]
        public IActionResult CleanMonth(int ID, int Year, int Month, int Mode)
        {
            // Mode 3 clears all invoice data for the month; any other mode clears the month, with
            // the flag true only for Mode 1, so Mode 0 and Mode 2 both pass false.
            if (Mode == 3)
            {
                accountsSummaryManager.ClearInvoiceForMonth(ID, Year, Month);

                LogHelper.WriteStatus(User, this, string.Format("Clear month all invoice information, Year: {0}, Month: {1}, AbonentID: {2}", Year, Month, ID));
            }
            else
            {
                accountsSummaryManager.ClearMonthForAbonent(ID, Year, Month, Mode == 1);

                LogHelper.WriteStatus(User, this, string.Format("Clear month, Year: {0}, Month: {1}, AbonentID: {2}", Year, Month, ID));
            }

            return Json(new { state = true });
        }

        [Route("AccountSummary/DeleteInvoice/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult DeleteInvoice(int ID, int Year, int Month)
        {
            // Per the log text, ID here is an account history record ID, not a subscriber ID.
            accountsSummaryManager.DeleteInvoice(ID, Year, Month);

            LogHelper.WriteStatus(User, this, string.Format("Delete invoice, Year: {0}, Month: {1}, Account history record ID: {2}", Year, Month, ID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/DeleteInvoices/{ID}/{Year}/{Month}/{AHID}")]
        [HttpPost]
        public IActionResult DeleteInvoices(int ID, int Year, int Month, int AHID)
        {
            // AHID is passed to the manager along with the subscriber ID and period.
            accountsSummaryManager.DeleteInvoices(ID, Year, Month, AHID);

            LogHelper.WriteStatus(User, this, string.Format("Delete invoices, Year: {0}, Month: {1}, Abonent ID: {2}", Year, Month, ID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/DeleteCharge/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult DeleteCharge(int ID, int Year, int Month)
        {
            // Per the log text, ID here is the charge record's ID.
            accountsSummaryManager.DeleteCharge(ID, Year, Month);

            LogHelper.WriteStatus(User, this, string.Format("Delete charge, Year: {0}, Month: {1}, ChargeID: {2}", Year, Month, ID));

            return Json(new { state = true });
        }

        [Route("AccountSummary/EditCharge/{ID}/{Year}/{Month}")]
        [HttpPost]
        public IActionResult EditCharge(int ID, int Year, int Month, decimal Cost, string Description)
        {
            // A null description is stored as an empty string, as in ChargeCustomService.
            accountsSummaryManager.EditCharge(ID, Year, Month, Cost, Description ?? "");

            LogHelper.WriteStatus(User, this, string.Format("Edit charge id = {0} for Year: {1} and Month: {2}.", ID, Year, Month));

            return Json(new { state = true });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type)
        {
            try
            {
                var user = await userManager.GetUserAsync(User);
                bool isAdmin = await userManager.IsInRoleAsync(user, "admin");
                Dictionary<int, bool> allowed = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
                // Cookies are read first so the export uses the user's visible columns, and the
                // manager itself is the data source passed to Save.
                accountsSummaryManager.ReadCookies(Request, Response);
                accountsSummaryManager.ForExport = accountsSummaryManager.GetAllAbonents(isAdmin, allowed);
                // Header texts must be localized before Save, because the export manager reads
                // them from accountsSummaryManager.
                LocalizationForExport();
                var manager = new TariscopeExportFileManager();
                manager.ExportResult += ManagerExportResult;
                // The temp path is built from the requested type; an unknown type such as "doc"
                // still exports as Excel under that name.
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "xlsx":
                    default:
                        accountsSummaryManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        accountsSummaryManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output is written to a ".txt" file on the server, but DownloadExport
                        // names the download with the requested type, so the user gets ".csv".
                        ExportFilePath += ".txt";
                        accountsSummaryManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        accountsSummaryManager.Format = ExportTo.Pdf;
                        break;
                }
                await manager.Save(accountsSummaryManager.Format, accountsSummaryManager, ExportFilePath);
                // Registering the path is what later lets DownloadExport serve it; the returned
                // fileName is this server path, and the client sends it back.
                IssuedExportFiles.TryAdd(ExportFilePath, 0);
                LogHelper.WriteStatus(User, this, "Export subscribers to " + type + ".");
                return Json(new { state = ExportSuccess, fileName = ExportFilePath });
            }
            catch (Exception e)
            {
                // Any failure is returned as JSON with the exception message and stack trace
                // instead of an error status.
                return Json(new { state = false, message = e.Message, stack = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_subscribers")
        {
            // TryRemove both checks that Export issued this path and removes it, so each export
            // can be downloaded once.
            if (!string.IsNullOrWhiteSpace(file) && IssuedExportFiles.TryRemove(file, out _))
            {
                // The bytes are read into memory before deletion, so the temp file can be removed
                // before the response is sent.
                var fileBytes = System.IO.File.ReadAllBytes(file);

                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                // The date and time parts are joined without padding or separators, so the length
                // of the download name varies with single-digit values.
                return File(fileBytes, "application/octet-stream", string.Format("{0}_{1}{2}{3}{4}{5}{6}.{7}", filename, DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }

            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Runs during manager.Save in Export and records the outcome that Export returns as
            // state.
            ExportSuccess = e.Successful;
        }
        [NonAction]
        public async Task<string> SaveFileToTemp(IFormFile file)
        {
            // Uploads go to a TariscopeWebAdmin folder under the system temp path, which is
            // created on first use.
            string temp = Path.GetTempPath() + "\\TariscopeWebAdmin\\";
            if (!Directory.Exists(temp)) Directory.CreateDirectory(temp);
            // Path.GetFileName keeps only the name part of the client-supplied file name, and
            // FileMode.Create overwrites an earlier upload with the same name.
            string fileName = Path.GetFileName(file.FileName);
            using (var fileStream = new FileStream(temp + "\\" + fileName, FileMode.Create))
            {
                await file.CopyToAsync(fileStream);
            }
            return temp + "\\" + fileName;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Sets headers by fixed positions 0 to 14, so ColumnHeaders must have at least 15
            // entries in this column order.
            accountsSummaryManager.ColumnHeaders[0] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullName;
            accountsSummaryManager.ColumnHeaders[1] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullExtension;
            accountsSummaryManager.ColumnHeaders[2] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullPlan;
            accountsSummaryManager.ColumnHeaders[3] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullTotalExtensions;
            accountsSummaryManager.ColumnHeaders[4] = QuataRo.Tariscope.WebAdministration.Resources.Resource.ID;
            accountsSummaryManager.ColumnHeaders[5] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullDescription;
            accountsSummaryManager.ColumnHeaders[6] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullContract;
            accountsSummaryManager.ColumnHeaders[7] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullBalance;
            accountsSummaryManager.ColumnHeaders[8] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullInfo;
            accountsSummaryManager.ColumnHeaders[9] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullAllExtensions;
            accountsSummaryManager.ColumnHeaders[10] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullContractDate;
            accountsSummaryManager.ColumnHeaders[11] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullConnDate;
            accountsSummaryManager.ColumnHeaders[12] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullDisDate;
            accountsSummaryManager.ColumnHeaders[13] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullAccount;
            accountsSummaryManager.ColumnHeaders[14] = QuataRo.Tariscope.WebAdministration.Resources.Resource.SubscriberTableFullExtensionDescription;
        }


        /// <summary>
        /// async void event handler: the manager does not wait for it, and exceptions outside the
        /// try blocks are not returned to any caller.
        /// </summary>
        [NonAction]
        private async void AccountsSummaryManagerAbonentProcessed(object sender, AccountsSummaryEventArg e)
        {
            TariscopeUser user;
            try
            {
                // If the current user cannot be resolved, the progress update is dropped, and the
                // poll keeps the last stored values.
                user = await userManager.GetUserAsync(User);
            }
            catch
            {
                return;
            }
            lock (DataStoreLock)
            {
                try
                {
                    // Stores the total count and the number of the subscriber just processed,
                    // which GetMonthActionStatus turns into a percentage.
                    DataStore[user.Email + "Total"] = e.GetTotalAbonents();
                    DataStore[user.Email + "Count"] = e.GetAbonentNumber();
                }
                catch
                {
                    DataStore.Add(user.Email + "Total", e.GetTotalAbonents());
                    DataStore.Add(user.Email + "Count", e.GetAbonentNumber());
                }
            }
        }

    }
}
