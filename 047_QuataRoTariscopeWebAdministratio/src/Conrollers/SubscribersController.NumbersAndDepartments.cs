/*
 * Handles the POST and GET endpoints for a subscriber tree: abonent rate-plan history, addresses,
 * extensions (DNs), departments and restriction views. Each write action that checks access first
 * does so through CanManageAbonents or through the user's allowed-department list, then calls
 * subscribersManager, writes a status log entry only after the manager call returns, and answers
 * with a JSON object carrying success. Department-level actions load the current user, treat the
 * "admin" role as unrestricted, and otherwise expand the user's AllowedDepartments JSON through
 * AccountsSummaryManager.GetAllAllowedDepartments. The session node id under NODE_ID_KEY selects
 * the node for department roots, new departments, new abonents and free-DN lookups.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using static Microsoft.AspNetCore.Http.StatusCodes;
using static QuataRo.Tariscope.WebAdministration.Managers.AccountsSummaryManager;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        #region post

        /// <summary>
        /// Counterpart of AddADNPlan for an abonent. The final true passed to AddPlanToHistory
        /// selects the abonent history instead of the DN history.
        /// </summary>
        [Route("Subscribers/AddAbonentPlan/{AbonentID:int}")]
        [HttpPost]
        public IActionResult AddAbonentPlan(int AbonentID)
        {
            // The access check runs before any form field is read, so a forbidden request returns
            // 403 even when its date is malformed.
            if (!CanManageAbonents(new[] { AbonentID })) return new StatusCodeResult(Status403Forbidden);
            bool result = false;

            // StringValues converts implicitly to string here. A missing or badly formatted "from"
            // throws before the plan is looked at.
            DateTime from = DateTime.Parse(Request.Form["from"]);
            int planId;

            // A non-numeric plan leaves success false and saves nothing.
            result = Int32.TryParse(Request.Form["plan"], out planId);
            if (result)
            {
                subscribersManager.AddPlanToHistory(AbonentID, planId, from, true);
                LogHelper.WriteStatus(User, this, $"Added a new rate plan for the abonent: {AbonentID}");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/DeleteAbonentPlan")]
        [HttpPost]
        public IActionResult DeleteAbonentPlan(int[] ids)
        {
            // Each id is deleted and logged on its own. If one deletion throws, the earlier ones
            // stay deleted and no JSON is sent.
            foreach (int id in ids)
            {
                subscribersManager.DeletePlan(id, true);
                LogHelper.WriteStatus(User, this, $"Abonent plan (id: {id}) deleted.");
            }
            return Json(new { success = true });
        }

        [Route("Subscribers/DeleteAddresses")]
        [HttpPost]
        public IActionResult DeleteAddresses(int[] ids)
        {
            // Same one-by-one pattern as DeleteAbonentPlan. These address ids get no access check
            // here.
            foreach (int id in ids)
            {
                subscribersManager.DeleteAddress(id);
                LogHelper.WriteStatus(User, this, $"Abonent address (id: {id}) deleted.");
            }
            return Json(new { success = true });
        }

        [Route("Subscribers/GetAddresses/{ID:int}")]
        [HttpPost]
        public IActionResult GetAddresses(int ID)
        {
            // Shares its name with the GET GetAddresses section action. The int route parameter
            // and the POST verb tell the two apart.
            return Json(new { success = true, address = subscribersManager.GetAddress(ID) });
        }

        [Route("Subscribers/GetDNAddress/{ID:int}")]
        [HttpPost]
        public IActionResult GetDNAddress(int ID)
        {
            return Json(new { success = true, address = subscribersManager.GetDNAddress(ID) });
        }

        [Route("Subscribers/GetBankAddress/{ID:int}")]
        [HttpPost]
        public IActionResult GetBankAddress(int ID)
        {
            return Json(new { success = true, address = subscribersManager.GetBankAddress(ID) });
        }

        [Route("Subscribers/GetAbonentPlan/{AbonentID:int}/{ID:int}")]
        [HttpPost]
        public IActionResult GetAbonentPlan(int AbonentID, int ID)
        {
            // The lookup takes both the abonent id and the history row id, so a row that belongs
            // to another abonent comes back null and gives 404.
            PlanHistoryItem history = subscribersManager.GetPlan(AbonentID, ID, true);

            if (history == null) { return NotFound(); }
            // This action uses the JSON key "from" while GetDNPlan uses "fromDate", so client code
            // reads a different field for each.
            return Json(new { success = true, plan = history.PlanId, from = history.FromDate });
        }

        [Route("Subscribers/UpdateAbonentPlan/{ID:int}")]
        [HttpPost]
        public IActionResult UpdateAbonentPlan(int ID)
        {
            bool result = false;

            // ID is the history row id, not the abonent id. The parsing rules are the same as in
            // AddAbonentPlan.
            DateTime from = DateTime.Parse(Request.Form["from"]);
            int planId;

            result = Int32.TryParse(Request.Form["plan"], out planId);
            if (result)
            {
                subscribersManager.UpdatePlanInHistory(ID, planId, from, true);
                LogHelper.WriteStatus(User, this, $"Updated the rate plan in the abonent history {ID}");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/GetRateName/{AbonentId:int}")]
        [HttpPost]
        public IActionResult GetRateName(int AbonentId)
        {
            // The full plan list is used here, including plan 1, so a current plan 1 still
            // resolves to a name.
            var plans = subscribersManager.GetRatePlans();
            int planId = subscribersManager.GetCurrentPlan(AbonentId, true);
             
            // When GetCurrentPlan returns an id that is not in the plan dictionary, the name falls
            // back to "-".
            var planName = plans.ContainsKey(planId) ? plans[planId] : "-";

            return Json(new { success = true, name = planName});
        }

        [Route("Subscribers/SetExIpActiveOnly")]
        [HttpPost]
        public IActionResult SetExIpActiveOnly(bool state)
        {
            // Only "checked" turns the active-only filter on when GetExtensions and LoadExtensions
            // read it back. False stores an empty string, which those readers treat as off.
            subscribersManager.WriteCookie(Response, ACTIVE_ONLY_DNS_KEY, state ? "checked" : "");
            return Json(new { success = true });
        }


        [Route("Subscribers/DeleteDN")]
        [HttpPost]
        public IActionResult DeleteDN(int[] ids)
        {
            // A log line is written only for DNs whose DeleteDN returned true. The response
            // reports success = true whatever each call returned.
            foreach (int id in ids)
            {
                if (subscribersManager.DeleteDN(id))
                {
                    LogHelper.WriteStatus(User, this, $"DN (id: {id}) deleted.");
                }
            }
            return Json(new { success = true });
        }

        [Route("Subscribers/DNtransfer/")]
        [HttpPost]
        public IActionResult DNtransfer(string extensions, string extensionIDs, string accountID, DateTime transdate, int subscriberID, string commentA, string commentB)
        {
            // Access is checked against subscriberID, the subscriber the extensions leave. The
            // receiving account is given as the accountID string.
            if (!CanManageAbonents(new[] { subscriberID })) return new StatusCodeResult(Status403Forbidden);
            subscribersManager.DNsTransfer(extensions, extensionIDs, accountID, subscriberID, transdate, commentA, commentB);
            LogHelper.WriteStatus(User, this, $"The extensions {extensions} were transfered from subscriber with ID = {subscriberID} to subscriber with ID = {accountID} from {transdate}.");
            return Json(new { success = true });
        }

        [Route("Subscribers/SetupDNAsMain/{ID:int}")]
        [HttpPost]
        public IActionResult SetupDNAsMain(int ID)
        {
            // The log entry and success both follow the manager's boolean result.
            bool result = subscribersManager.SetupDNAsMain(ID);

            if (result)
            {
                LogHelper.WriteStatus(User, this, $"DN (id: {ID}) is primary now.");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/GetRanges/{ID:int}")]
        [HttpPost]
        public IActionResult GetRanges(int ID)
        {
            return Json(new { success = true, ranges = subscribersManager.GetRanges(ID) });
        }

        [Route("Subscribers/GetFreeDNs/{ID:int}")]
        [HttpPost]
        public IActionResult GetFreeDNs(int ID)
        {
            return Json(new { success = true, dns = subscribersManager.GetFreeDNs(ID) });
        }

        /// <summary>
        /// LicenseOverflow runs as a service filter before the action. Its rules are in the filter,
        /// not here.
        /// </summary>
        [ServiceFilter(typeof(LicenseOverflow))] // main limitation
        [Route("Subscribers/AddDN/{PBXID:int}/{AbonentID:int}")]
        [HttpPost]
        public IActionResult AddDN(int PBXID, int AbonentID, string DN, string Description, bool FromEnable, bool ToEnable, int Type)
        {
            // A ServiceFilter can stop the request before this line runs, so the access check runs
            // only on requests the filter let through.
            if (!CanManageAbonents(new[] { AbonentID })) return new StatusCodeResult(Status403Forbidden);
            bool result = false;
            // DN takes three forms. "from-to" is an inclusive numeric range, "a;b;c" is a list,
            // and anything else is a single extension. A value with both '-' and ';' is handled as
            // a range.
            if (DN.Contains('-'))
            {
                // RemoveEmptyEntries drops empty pieces. A value like "-100" therefore splits into
                // one piece, fails the Length == 2 test, and returns success false with nothing
                // added.
                String[] rng = DN.Split('-', StringSplitOptions.RemoveEmptyEntries);
                ulong from, to;
                // Both ends must parse as ulong. Example: "100-103" adds 100, 101, 102 and 103.
                // When from is greater than to, the loop adds nothing but result is still set to
                // true.
                if ((rng.Length == 2) && ulong.TryParse(rng[0], out from) && ulong.TryParse(rng[1], out to))
                {
                    for (ulong extension = from; extension <= to; extension++)
                    {
                        // ulong.ToString drops leading zeros, so "0100-0101" creates extensions
                        // "100" and "101". The "fromdt" and "todt" form fields are parsed again on
                        // every pass, and a bad value throws partway through the range.
                        subscribersManager.AddNewDN(PBXID, AbonentID, extension.ToString(),
                            Description,
                            FromEnable,
                            ToEnable,
                            DateTime.Parse(Request.Form["fromdt"]),
                            DateTime.Parse(Request.Form["todt"]),
                            Type: Type);
                    }
                    // In this branch success means the range parsed. It does not reflect the
                    // values returned by AddNewDN.
                    result = true;
                }
                else
                {
                    result = false;
                }
                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Added a new range of DNs for the abonent (id: {AbonentID}).");
                }
            }
            else if (DN.Contains(';'))
            {
                // Each non-empty piece between semicolons is added as it stands, without trimming,
                // so "1;;2" adds "1" and "2".
                foreach (var extension in DN.Split(';', StringSplitOptions.RemoveEmptyEntries))
                {
                    subscribersManager.AddNewDN(PBXID, AbonentID, extension,
                        Description,
                        FromEnable,
                        ToEnable,
                        DateTime.Parse(Request.Form["fromdt"]),
                        DateTime.Parse(Request.Form["todt"]),
                        Type: Type);
                    result = true;
                }
                // In this branch success is true whenever the loop finishes, even if the list had
                // no pieces or AddNewDN returned false.
                result = true;
                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Added a new list of DNs for the abonent (id: {AbonentID}).");
                }
            }
            else
            {
                // Only in this single-DN branch does success come from AddNewDN itself.
                result = subscribersManager.AddNewDN(PBXID, AbonentID, DN,
                    Description,
                    FromEnable,
                    ToEnable,
                    DateTime.Parse(Request.Form["fromdt"]),
                    DateTime.Parse(Request.Form["todt"]),
                    Type: Type);
                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Added new DN for the abonent (id: {AbonentID}).");
                }
            }
            return Json(new { success = result });
        }

        [Route("Subscribers/IsFreeDN/{PBXID:int}")]
        [HttpPost]
        public IActionResult IsFreeDN(int PBXID, string DN)
        {
            return Json(new { success = subscribersManager.IsDNFree(PBXID, DN) });
        }

        [Route("Subscribers/IsFreeDN2/{ID:int}/{PBXID:int}")]
        [HttpPost]
        public IActionResult IsFreeDN2(int ID, int PBXID, string DN)
        {
            // This overload also takes ID. IsFreeDN has no such argument.
            var result = subscribersManager.IsDNFree(ID, PBXID, DN);
            return Json(new { success = result});
        }

        [Route("Subscribers/GetDN/{ID:int}")]
        [HttpPost]
        public IActionResult GetDN(int ID)
        {
            return Json(new { success = true, dn = subscribersManager.GetDN(ID) });
        }

        [Route("Subscribers/EditDN/{ID:int}/{PBXID:int}")]
        [HttpPost]
        public IActionResult EditDN(int ID, int PBXID, string DN, string Description, bool FromEnable, bool ToEnable, int Type)
        {
            // Both dates are required form fields. DateTime.Parse throws when either one is
            // missing or malformed.
            var FromDate = DateTime.Parse(Request.Form["fromdt"]);
            var ToDate = DateTime.Parse(Request.Form["todt"]);
            // An end date in any year other than 3000 is pushed to 23:59:59 of the same day. For
            // example, a date parsed at midnight becomes that day at 23:59:59, so the DN stays
            // valid through its last day. Year-3000 dates are kept exactly as sent.
            if (ToDate.Year != 3000)
            {                                
                TimeSpan aend = new TimeSpan(23, 59, 59);
                ToDate = ToDate.Add(aend);
            }
            bool result = false;
            // A null Description is replaced by an empty string before it reaches the manager.
            // AddDN passes Description on unchanged.
            result = subscribersManager.EditDN(ID, PBXID, DN, Description ?? string.Empty,
                FromEnable,
                ToEnable,
                FromDate,
                ToDate,
                Type: Type);

            if (result)
            {
                LogHelper.WriteStatus(User, this, $"DN (id: {ID}) was editing.");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/AddDepartment/{RootID:int}")]
        [HttpPost]
        public async Task<IActionResult> AddDepartment(int RootID, string Name)
        {
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            // Admins skip the department lookup, so both values stay null and the isAdmin check
            // below never touches them.
            Dictionary<int, bool> userAccessDepartments = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            List<int> allAllowedDepartments = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(userAccessDepartments);

            int nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);

            // RootID -1 means "add under the node's root department", which is looked up from the
            // session node id. The access check then runs against that resolved id.
            var departmentID = RootID == -1 ? subscribersManager.GetRootDepartmentID(nodeID) : RootID;

            // isAdmin is tested first, so the null allAllowedDepartments list is never read for
            // admins.
            if (isAdmin || allAllowedDepartments.Contains(departmentID))
            {
                bool result = subscribersManager.AddDepartment(departmentID, nodeID, Name);

                if (result)
                {
                    LogHelper.WriteStatus(User, this, "Added new department: '" + Name + "'.");
                }
                return Json(new { success = result });
            }
            else
            {                
                return new StatusCodeResult(Status403Forbidden);
            }
        }

        [ServiceFilter(typeof(LicenseOverflow))] // main limitation
        [Route("Subscribers/AddAbonent/{RootID:int}")]
        [HttpPost]
        public async Task<IActionResult> AddAbonent(int RootID, string Name)
        {
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> userAccessDepartments = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            List<int> allAllowedDepartments = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(userAccessDepartments);

            int nodeID = HttpContext.Session.GetInt(NODE_ID_KEY);

            // Same root resolution and access rule as AddDepartment.
            var departmentID = RootID == -1 ? subscribersManager.GetRootDepartmentID(nodeID) : RootID;

            if (isAdmin || allAllowedDepartments.Contains(departmentID))
            {
                int id = subscribersManager.AddAbonent(departmentID, nodeID, Name);
                // The manager returns the new abonent id. Any value of 0 or below counts as
                // failure, and that value is still returned as abonentid.
                bool result = id > 0;

                if (result)
                {
                    // SettingAccountId runs only for a created abonent, before the log entry is
                    // written.
                    subscribersManager.SettingAccountId(id);
                    LogHelper.WriteStatus(User, this, $"Added a new abonent (name: '{Name}', id: {id}).");
                }

                return Json(new { success = result, abonentid = id });
            }
            else
            {                
                return new StatusCodeResult(Status403Forbidden);
            }
        }

        // An abonent is managed through its department; one that the database does not hold is in none.
        private bool CanManageAbonents(IEnumerable<int> IDs) => IDs.Select(ID => subscribersManager.GetAbonent(ID)?.DepartmentID ?? 0).Distinct().All(CanManageDepartment);

        [Route("Subscribers/DeleteAbonent")]
        [HttpPost]
        public IActionResult DeleteAbonent(string IDs)
        {
            // IDs is a delimited string that IDsToList turns into ints for the check, but
            // DeleteAbonent receives the raw string. An empty list passes the check, because All
            // returns true on an empty sequence.
            if (!CanManageAbonents(subscribersManager.IDsToList(IDs))) return new StatusCodeResult(Status403Forbidden);
            bool result = subscribersManager.DeleteAbonent(IDs);

            if (result)
            {
                LogHelper.WriteStatus(User, this, $"Abonent (ids: {IDs}) were removing.");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/DeleteDepartment")]
        [HttpPost]
        public async Task<IActionResult> DeleteDepartment(string IDs)
        {
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> userAccessDepartments = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            List<int> allAllowedDepartments = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(userAccessDepartments);

            List<int> items = subscribersManager.IDsToList(IDs);

            // Intersect returns distinct values. Every listed id must be allowed, and if the same
            // id appears twice the counts differ, so the request gets 403.
            if (isAdmin || (items.Intersect(allAllowedDepartments).Count() == items.Count()))
            {
                // The session node id goes with the department ids so the manager works within the
                // current node.
                bool result = subscribersManager.DeleteDepartment(items, HttpContext.Session.GetInt(NODE_ID_KEY));

                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Department (ids: {IDs}) were removing.");
                }

                return Json(new { success = result });
            }
            else
            {                
                return new StatusCodeResult(Status403Forbidden);
            }
        }

        [Route("Subscribers/MoveAbonent/{DepartmentID:int}")]
        [HttpPost]
        public IActionResult MoveAbonent(int DepartmentID, string IDs)
        {
            // Both checks must pass: the target department, and the department of every abonent
            // being moved.
            if (!CanManageDepartment(DepartmentID) || !CanManageAbonents(subscribersManager.IDsToList(IDs))) return new StatusCodeResult(Status403Forbidden);
            subscribersManager.MoveAbonent(IDs, DepartmentID);
            LogHelper.WriteStatus(User, this, $"Abonents (ids: {IDs}) were moving to the department (id: {DepartmentID}).");
            return Json(new { success = true });
        }

        [Route("Subscribers/MoveDepartment/{DepartmentID:int}")]
        [HttpPost]
        public async Task<IActionResult> MoveDepartment(int DepartmentID, string IDs)
        {
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> userAccessDepartments = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            List<int> allAllowedDepartments = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(userAccessDepartments);

            List<int> items = subscribersManager.IDsToList(IDs);

            // Only the departments being moved are checked against the allowed list here.
            // DepartmentID, the target, goes to the manager as sent.
            if (isAdmin || (items.Intersect(allAllowedDepartments).Count() == items.Count()))
            {
                subscribersManager.MoveDepartment(items, DepartmentID);
                // The log joins the parsed ids rather than echoing the raw IDs string, so it shows
                // what IDsToList understood.
                LogHelper.WriteStatus(User, this, $"Department (ids: {string.Join(",", items)}) were moving to the department (id: {DepartmentID}).");
                return Json(new { success = true });
            }
            else
            {                
                return new StatusCodeResult(Status403Forbidden);
            }
        }
        #endregion 

        #region get

        [Route("Subscribers/LoadRestrictions/{ID:int}")]
        [HttpGet]
        public async Task<IActionResult> LoadRestrictions(int ID, bool IsDepartment)
        {
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            Dictionary<int, bool> userAccessDepartments = isAdmin ? null : JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
            List<int> allAllowedDepartments = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(userAccessDepartments);

            // The department check applies only when IsDepartment is true. For an abonent ID the
            // section is returned without checking access.
            if (IsDepartment == false || isAdmin || allAllowedDepartments.Contains(ID))
            {
                ViewBag.ID = ID;
                ViewBag.Name = subscribersManager.GetName(ID, IsDepartment);
                // The view receives 1 or 0 rather than a bool.
                ViewBag.IsDepartment = IsDepartment ? 1 : 0;
                ViewBag.Categories = subscribersManager.GetCategories(Resource.AllCategories);
                // The persisted "RestrictClass" value is a '|'-separated list. When the value is
                // empty, Split returns one empty string, so the view gets a single blank entry
                // rather than none.
                ViewBag.RestrictClasses = PersistVariables.ReadValue("RestrictClass", String.Empty).Split('|');
                return PartialView("RestrictionsSection");
            }
            else
            {
                return new StatusCodeResult(Status403Forbidden);                
            }
        }

        [Route("Subscribers/LoadFreeDNs")]
        [HttpGet]
        public IActionResult LoadFreeDNs()
        {
            return PartialView("FreeDNsSection");
        }

        [Route("Subscribers/LoadFreeDNsTable")]
        [HttpGet]
        public IActionResult LoadFreeDNsTable(string Search)
        {
            int nodeId = HttpContext.Session.GetInt(NODE_ID_KEY);
            // The search text and the session node id both go to GetUnusedDNs. The table then
            // lists unused extensions for the current node only.
            return PartialView("~/Views/Subscribers/Tables/FreeDNsTable.cshtml", subscribersManager.GetUnusedDNs(Search, nodeId));
        }
        #endregion
    }
}
