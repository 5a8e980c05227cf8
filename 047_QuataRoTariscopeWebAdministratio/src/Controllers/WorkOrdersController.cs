/*
 * Serves the admin pages that create, edit, list, cancel, delete and export work orders.
 * WorkOrdersManager does the storage and queries, and the Identity UserManager looks up employees
 * and the current user. Create and Update save the order first, then use the id it returns to
 * rewrite linked subscribers, optional addresses and performers. Load and Export filter orders the
 * same way: Load, then Filter by search text, optional dates and ticked states, then Sort. Export
 * writes a temp file and records its full path in a static registry. DownloadExport serves only a
 * path it can remove from that registry, then deletes the file.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Claims;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Every action needs the admin role and must also pass the LicenseProviderOnly service filter.
    /// </summary>
    [Authorize(Roles = "admin")]
    [ServiceFilter(typeof(LicenseProviderOnly))]
    public class WorkOrdersController : BaseManagementController
    {
        private readonly UserManager<TariscopeUser> userManager;
        private readonly WorkOrdersManager workOrdersManager;
        /// <summary>
        /// ManagerExportResult sets this when the export manager raises ExportResult during Save,
        /// and Export reads it after awaiting Save. It starts false, so if the event never fires
        /// the reply reports failure.
        /// </summary>
        private bool ExportSuccess;
        /// <summary>
        /// Holds the full paths of export files that have been issued but not yet downloaded.
        /// Because it is static, every request and controller instance shares it. Only the keys
        /// matter; the byte value is a placeholder. Keys compare case-insensitively, so paths that
        /// differ only in letter case count as the same entry.
        /// </summary>
        private static readonly ConcurrentDictionary<string, byte> IssuedExports = new ConcurrentDictionary<string, byte>(StringComparer.OrdinalIgnoreCase);

        public WorkOrdersController(UserManager<TariscopeUser> userManager, WorkOrdersManager workOrdersManager)
        {
            this.workOrdersManager = workOrdersManager;
            this.userManager = userManager;
        }

        [Route("WorkOrders")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("WorkOrders/NoEmployee")]
        public async Task<IActionResult> NoEmployee()
        {
            // The pattern matches only a non-null list with at least one employee. A null result
            // or an empty list falls to default, which shows the page saying there are no
            // employees.
            switch (await userManager.GetUsersInRoleAsync("employee"))
            {
                case { } users when users.Count > 0:
                    return RedirectToAction("Create");
                default:
                    return View();
            }
        }

        [Route("WorkOrders/HasEmployee")]
        [HttpPost]
        public async Task<IActionResult> HasEmployee()
        {
            // Same employee check as NoEmployee, but it answers with a JSON flag instead of
            // redirecting.
            switch (await userManager.GetUsersInRoleAsync("employee"))
            {
                case { } users when users.Count > 0:
                    return Json(new {success = true});
                default:
                    return Json(new {success = false});
            }
        }

        [Route("WorkOrders/Create")]
        public async Task<IActionResult> Create()
        {
            var users = await userManager.GetUsersInRoleAsync("employee");
            // With no employees the form is pointless, so the user is sent to NoEmployee.
            // Otherwise each employee becomes a performer option, with the email standing in for a
            // missing name.
            if (users.Count == 0)
                return RedirectToAction("NoEmployee");

            var list = new List<WorkOrderPerformer>();
            foreach (var i in users)
                list.Add(new WorkOrderPerformer {Id = i.Id, Email = i.Email, Name = i.Name ?? i.Email});

            ViewBag.AbonentListType = 1;
            ViewBag.AbonentsListAlternative = string.Empty;
            ViewBag.Employees = list;
            ViewBag.SelectedEmployees = new List<WorkOrderPerformer>();

            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // AllowedDevices holds a JSON object keyed by device number, and only the keys are
            // used. For example {"3":true,"7":false} gives "3,7", because the boolean values are
            // ignored. If deserialization yields null, an empty dictionary is used instead.
            var deviceList = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>();
            ViewBag.Devices = string.Join(",", deviceList.Select(i => i.Key));
            // Creating reuses the Edit view with a blank WorkOrder. List type 1 and an empty
            // alternative list are the defaults the form starts from.
            return View("Edit", new WorkOrder());
        }

        [Route("WorkOrders/Create")]
        [HttpPost]
        public async Task<IActionResult> Create(
            WorkOrder model,
            [FromForm] string SelectedEmployees,
            [FromForm] int AbonentListType,
            [FromForm] string AbonentsListAlternative,
            [FromForm] bool AppendAddresses)
        {
            // Only creation stamps RecDate, using local server time. The issuer is always the
            // signed-in user, whatever the form posted.
            model.RecDate       = DateTime.Now;
            model.OrderIssuerId = userManager.GetUserId(User);
            model.Description   = model.Description ?? string.Empty;
            model.Code          = model.Code ?? string.Empty;
            // With no end action, any scenario text that was posted is cleared so it is not
            // stored.
            if (model.EndActionType == OrderEndActionEnum.Empty) model.EndActionScenario = string.Empty;

            // SaveOrder returns the order id. Linking, logging and notifying happen only for a
            // positive id. Any other value skips them all, but the user is still redirected to
            // Index.
            var success = workOrdersManager.SaveOrder(model);
            if (success > 0)
            {
                // Comma lists are split with empty entries dropped, so "4,,9," becomes ["4","9"].
                // A null field counts as an empty list.
                workOrdersManager.UpdateLinked(success, AbonentListType, (AbonentsListAlternative ?? "").Split(new[]{','}, StringSplitOptions.RemoveEmptyEntries));
                // AppendLinkedAddreses runs after UpdateLinked, so it acts on the links just
                // written.
                if(AppendAddresses) workOrdersManager.AppendLinkedAddreses(success);
                
                workOrdersManager.UpdatePerformers(success, (SelectedEmployees ?? "").Split(new[] {','}, StringSplitOptions.RemoveEmptyEntries));
                LogHelper.WriteStatus(User, this, $"Created a new work order: {success}");

                // Performers are read back after UpdatePerformers so that the notification reaches
                // the newly assigned people.
                var emails = await userManager.GetEmails(workOrdersManager.GetOrderPersons(success, true));
                LogHelper.WriteStatus(User, this, $"Try to notify the performers ({emails}) about the new work order: {success}");
                await workOrdersManager.Notify(emails, success);
            }

            return RedirectToAction("Index");
        }

        [Route("WorkOrders/Update/{ID:int}")]
        public async Task<IActionResult> Update(int ID)
        {
            // The order is loaded before the employee check, so it is fetched even when the user
            // is then redirected to NoEmployee.
            var model = workOrdersManager.GetWorkOrder(ID);

            switch (await userManager.GetUsersInRoleAsync("employee"))
            {
                case { } users when users.Count == 0:
                    return RedirectToAction("NoEmployee");
                case { } users:
                {
                    var list = new List<WorkOrderPerformer>();
                    foreach (var i in users)
                        list.Add(new WorkOrderPerformer {Id = i.Id, Email = i.Email, Name = i.Name ?? i.Email});

                    var (linked, select) = workOrdersManager.GetLinked(ID);
                    // GetLinked returns a flag and a selection string. A true flag gives list type
                    // 1 and false gives 2, and the string fills the alternative list field.
                    ViewBag.AbonentListType = linked ? 1 : 2;
                    ViewBag.AbonentsListAlternative = select;
                    ViewBag.Employees = list;
                    // Selected performers carry only their Id. The view matches them against the
                    // full Employees list for names.
                    ViewBag.SelectedEmployees = workOrdersManager.GetOrderPersons(ID, false).Select(i =>
                        new WorkOrderPerformer
                        {
                            Id = i
                        }).ToList();

                    var user = await userManager.GetUserAsync(User);
                    var isAdmin = await userManager.IsInRoleAsync(user, "admin");
                    var deviceList = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDevices ?? "") ?? new Dictionary<int, bool>();
                    ViewBag.Devices = string.Join(",", deviceList.Select(i => i.Key));
                    break;
                }
            }

            return View("Edit", model);
        }

        [Route("WorkOrders/Update/{ID:int}")]
        [HttpPost]
        public IActionResult Update(
            int ID,
            WorkOrder model,
            [FromForm] string SelectedEmployees,
            [FromForm] int AbonentListType,
            [FromForm] string AbonentsListAlternative,
            [FromForm] bool AppendAddresses)
        {
            // The issuer is overwritten with the current user. RecDate is not set here, so it
            // keeps whatever model binding supplied.
            model.OrderIssuerId = userManager.GetUserId(User);
            model.Description   = model.Description ?? string.Empty;
            model.Code          = model.Code ?? string.Empty;
            if (model.EndActionType == OrderEndActionEnum.Empty) model.EndActionScenario = string.Empty;
            
            // Unlike Create, the returned id goes straight into the linking calls, and no
            // performer notification is sent after an update.
            var success = workOrdersManager.SaveOrder(model);
            workOrdersManager.UpdateLinked(success, AbonentListType, (AbonentsListAlternative ?? "").Split(new[]{','}, StringSplitOptions.RemoveEmptyEntries));
            if(AppendAddresses) workOrdersManager.AppendLinkedAddreses(success);
            
            workOrdersManager.UpdatePerformers(success, (SelectedEmployees ?? "").Split(new[] {','}, StringSplitOptions.RemoveEmptyEntries));
            LogHelper.WriteStatus(User, this, $"Updated the new order: {success}");

            return RedirectToAction("Index");
        }


        [Route("WorkOrders/Load")]
        public async Task<IActionResult> Load(string Search, string From, string To, bool FromEnabled, bool ToEnabled, bool New, bool InAction, bool Canceled, bool Completed)
        {
            // When parsing fails the date is DateTime.MinValue. It only matters when the matching
            // Enabled flag is set, because otherwise null is passed.
            DateTime.TryParse(From, out var dateFrom);
            DateTime.TryParse(To, out var dateTo);
            // Cookies are read first, before the columns, sort column and direction are taken from
            // the manager and before Sort runs on the filtered list.
            workOrdersManager.ReadCookies(Request,Response);
            ViewBag.columnArray = workOrdersManager.GetTableColumns();
            ViewBag.SortColName = workOrdersManager.SortColumnName;
            ViewBag.SortDir = workOrdersManager.IsAsc;

            // Only the ticked states are collected. If none are ticked, an empty array goes to
            // Filter and the manager decides what that means.
            var states = new List<OrderStateEnum>();
            if (New) states.Add(OrderStateEnum.NewOrder);
            if (InAction) states.Add(OrderStateEnum.InAction);
            if (Canceled) states.Add(OrderStateEnum.Canceled);
            if (Completed) states.Add(OrderStateEnum.Completed);
            // Search text is lower-cased and null becomes "". The manager filters the full set of
            // loaded orders, then sorts the result.
            var list = workOrdersManager.Sort(workOrdersManager.Filter(
                workOrdersManager.Load(),
                (Search ?? "").ToLower(),
                FromEnabled ? dateFrom : (DateTime?) null,
                ToEnabled ? dateTo : (DateTime?) null,
                states.ToArray()
            ));

            // Builds one performer label per order id. The first performer id is resolved to "Name
            // (Email)" when that user exists, and otherwise the raw id is kept. A blank id gives
            // Resource.CallDirectionUnknown. With two or more performers, the first name is
            // formatted through Resource.AtAlX0.
            var dic = new Dictionary<int, string>();
            foreach (var order in list)
            {
                var person = workOrdersManager.GetOrderPersons(order.ID, false);
                var name = person.FirstOrDefault(); 
                if (!string.IsNullOrWhiteSpace(name))
                {
                    var u = await userManager.FindByIdAsync(name);
                    if (u != null) name = u.Name + " (" + u.Email + ")";
                }
                    
                dic.Add(order.ID, string.IsNullOrWhiteSpace(name) ? Resource.CallDirectionUnknown : person.Count > 1 ? string.Format(Resource.AtAlX0, name) : name);
            }

            ViewBag.Performers = dic;
            return PartialView("OrdersTable", list);
        }

        [Route("WorkOrders/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Cookie state is loaded before SetSort changes the sort and writes it back through
            // the response.
            workOrdersManager.ReadCookies(Request,Response);
            workOrdersManager.SetSort(Response, colName);
            return Json(new {success = true});
        }

        [Route("WorkOrders/Cancel/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> Cancel(int ID)
        {
            // Performers are notified only when cancelling succeeds. A failure is just logged, and
            // the JSON carries the same flag either way.
            var success = workOrdersManager.CancelOrder(ID);
            if (success)
            {
                var emails = await userManager.GetEmails(workOrdersManager.GetOrderPersons(ID, true));
                LogHelper.WriteStatus(User, this, $"Try to notify the performers ({emails}) about the work order canceled: {ID}");
                await workOrdersManager.Notify(emails, ID);
            }
            else
            {
                LogHelper.WriteStatus(User, this, $"Unable to cancel the work order: {ID}");    
            }
            
            
            return Json(new {success});
        }

        [Route("WorkOrders/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            var order  = workOrdersManager.GetWorkOrder(ID);
            // The && short-circuits, so orders that are new or in action are refused without
            // DeleteOrder ever being called. Only orders in some other state reach the delete.
            var result = order.State != OrderStateEnum.InAction && order.State != OrderStateEnum.NewOrder && workOrdersManager.DeleteOrder(ID);

            if (result)
                LogHelper.WriteStatus(User, this, $"The work order (id: {ID}) deleted.");
            else
                LogHelper.WriteStatus(User, this, $"Unable to delete the work order: {ID}");
            return Json(new {success = result});
        }

        [Route("WorkOrders/Details/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> Details(int ID)
        {
            var order = workOrdersManager.GetWorkOrder(ID);
            var persons = await userManager.GetNames(workOrdersManager.GetOrderPersons(ID, false));
            // Linked subscribers come first. If there are none, departments are used with a
            // JobReportSource prefix, and if both are blank the text is Resource.NoLinked.
            var subscribers = workOrdersManager.GetAbonents(ID);
            if (string.IsNullOrWhiteSpace(subscribers))
            {
                subscribers = workOrdersManager.GetDepartments(ID);
                subscribers = string.IsNullOrWhiteSpace(subscribers) ? Resource.NoLinked : Resource.JobReportSource + ": " + subscribers;
            }
            else
            {
                subscribers = Resource.Subscribers + ": " + subscribers;
            }

            // The end comment stays null unless the order is Completed. A completed order with a
            // blank comment gets Resource.NoEndCommentary.
            string endComment = null;
            if (order.State == OrderStateEnum.Completed)
            {
                endComment = string.IsNullOrWhiteSpace(order.EndComment) ? Resource.NoEndCommentary : order.EndComment;
            }
            
            return Json(new
            {
                success = true,
                descr   = string.IsNullOrWhiteSpace(order.Description) ? Resource.NoDescription : order.Description,
                persons,
                subscribers = subscribers,
                endComment
            });
        }

        [HttpPost]
        public async Task<IActionResult> Export(string type, string Search, string From, string To, bool FromEnabled, bool ToEnabled, bool New, bool InAction, bool Canceled, bool Completed)
        {
            try
            {
                DateTime.TryParse(From, out var dateFrom);
                DateTime.TryParse(To, out var dateTo);
                
                var states = new List<OrderStateEnum>();
                if (New) states.Add(OrderStateEnum.NewOrder);
                if (InAction) states.Add(OrderStateEnum.InAction);
                if (Canceled) states.Add(OrderStateEnum.Canceled);
                if (Completed) states.Add(OrderStateEnum.Completed);
                // Uses the same filter chain as Load. The result is stored on the manager's
                // ForExport, and the manager itself is passed to Save below.
                workOrdersManager.ForExport = workOrdersManager.Sort(workOrdersManager.Filter(
                    workOrdersManager.Load(), 
                    (Search ?? "").ToLower(),
                    FromEnabled ? dateFrom : (DateTime?) null,
                    ToEnabled ? dateTo : (DateTime?) null,
                    states.ToArray()
                    ));
                LocalizationForExport();
                var export = new TariscopeExportFileManager();
                export.ExportResult += ManagerExportResult;
                // The temp name comes from the requested type, and csv files get ".txt" appended
                // to it.
                var ExportFilePath = TempPathManager.GetTempFileName(type);
                
                if (type == "csv") ExportFilePath += ".txt";
                // The path is registered before saving, in full-path form, so DownloadExport can
                // later match it however the file argument is written.
                IssuedExports.TryAdd(Path.GetFullPath(ExportFilePath), 0);

                // Any type other than html, csv or pdf, including null, falls back to Excel.
                workOrdersManager.Format = type switch
                {
                    "html" => ExportTo.Html,
                    "csv" => ExportTo.Csv,
                    "pdf" => ExportTo.Pdf,
                    _ => ExportTo.Excel
                };
                
                await export.Save(workOrdersManager.Format , workOrdersManager, ExportFilePath);
                
                LogHelper.WriteStatus(User, this, "Export damaged days to " + type);

                // The reply pairs the flag set by ManagerExportResult with the path that
                // DownloadExport expects back.
                return Json(new
                {
                    success = ExportSuccess,
                    file = ExportFilePath
                });
            }
            catch (Exception ex)
            {
                // Any exception from filtering or saving comes back as JSON with its message and
                // stack trace instead of the file path.
                return Json(new
                {
                    success = false,
                    errorMsg = ex.Message,
                    errorMsgDetail = ex.StackTrace
                });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            if (!string.IsNullOrWhiteSpace(file))
            {
                // Removing the path from the registry lets each issued file be downloaded once. An
                // unregistered or already-used path returns null.
                if (!IssuedExports.TryRemove(Path.GetFullPath(file), out _))
                    return null;

                // The bytes are read before the file is deleted, so the file can be removed and
                // its contents still sent.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);

                // The date parts are not zero-padded. Month 3, day 5, hour 9, minute 7 and second
                // 2 add "35972" after the year, so the name length varies.
                return File(fileBytes, "application/octet-stream", $"Export_work_orders_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Export attaches this handler to ExportResult before calling Save.
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
        }
    }
}
