/*
 * Serves the partial views and JSON endpoints behind a subscriber's extensions, postal addresses
 * and rate-plan history, handing all storage work to subscribersManager. The section actions fill
 * ViewBag with lookup data, such as PBXs for the node ID held in session, rate plans and accounts,
 * and then return a shell partial. The Load and Table actions return a table partial for one ID.
 * The mutating POST actions read form fields, call the manager, write a status line through
 * LogHelper and return JSON with a success flag. The plan calls take a trailing flag: the DN
 * actions pass false, and the abonent plan table passes true.
 */
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.TariscopeViews;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Base;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        [Route("Subscribers/GetExtensions")]
        [HttpGet]
        public IActionResult GetExtensions()
        {
            // The PBX list is limited to the node ID stored under NODE_ID_KEY in the session, so
            // what appears depends on the node the user has selected.
            ViewBag.PBXs = subscribersManager.GetPBXs(HttpContext.Session.GetInt(NODE_ID_KEY));
            // Reads the active-only filter from a cookie, passing "checked" to ReadCookie. The
            // value is handed to the view as a string, and LoadExtensions turns the same cookie
            // into a bool.
            ViewBag.ActiveOnly = subscribersManager.ReadCookie(Request, Response, ACTIVE_ONLY_DNS_KEY, "checked");
            ViewBag.Plans = subscribersManager.GetRatePlans2(false);
           
            // Adds an entry under key 0 labelled with Resource.CallType_NV beside the real rate
            // plans.
            ViewBag.Plans.Add(0, Resource.CallType_NV);
            // The cast and OrderBy swap the dictionary for a key-sorted sequence, so the key 0
            // entry added just above comes first in the view.
            ViewBag.Plans = (ViewBag.Plans as Dictionary<int, string>)
                .OrderBy(x => x.Key);

            // An Account instance is created only to call GetAccounts, and the returned list
            // replaces the empty one created on the next line.
            var accountsManager = new QuataRo.Tariscope.WebAdministration.Managers.Base.Account();
            var accounts = new List<QuataRo.Tariscope.WebAdministration.Managers.Base.Account>();
            accounts = accountsManager.GetAccounts();
            ViewBag.Accounts = accounts;

            return PartialView("ExtensionIPSection");
        }

        [Route("Subscribers/LoadExtensions/{ID:int}")]
        [HttpGet]
        public IActionResult LoadExtensions(int ID)
        {
            // Fills the same PBX and plan lookups as GetExtensions, including the key 0 entry,
            // because the table partial needs them for its rows. The plans are not sorted here.
            ViewBag.PBXs = subscribersManager.GetPBXs(HttpContext.Session.GetInt(NODE_ID_KEY));
            ViewBag.Plans = subscribersManager.GetRatePlans2(false);
            ViewBag.Plans.Add(0, Resource.CallType_NV);
            // The second argument becomes true only when the cookie value equals "checked"
            // exactly, so any other value loads every extension rather than active ones only.
            return PartialView("~/Views/Subscribers/Tables/ExtensionIPTable.cshtml", 
                subscribersManager.LoadExtensions(ID, subscribersManager.ReadCookie(Request, Response, 
                ACTIVE_ONLY_DNS_KEY, "checked") == "checked"));
        }

        [Route("Subscribers/GetAddresses")]
        [HttpGet]
        public IActionResult GetAddresses()
        {
            return PartialView("AbonentAddressesSection");
        }

        [Route("Subscribers/LoadAddresses/{ID:int}")]
        [HttpGet]
        public IActionResult LoadAddresses(int ID)
        {
            return PartialView("~/Views/Subscribers/Tables/AddressesTable.cshtml", subscribersManager.LoadAbonentAddresses(ID));
        }

        [Route("Subscribers/AddAddress/{ID:int}")]
        [HttpPost]
        public IActionResult AddAddress(int ID)
        {
            // Rejects the request with 403 before anything is stored if CanManageAbonents refuses
            // this abonent ID.
            if (!CanManageAbonents(new[] { ID })) return StatusCode(403);
            subscribersManager.AddAbonentAddress(
                ID,
                Request.Form["Name"],
                Request.Form["City"],
                Request.Form["ZipCode"],
                Request.Form["Area"],
                Request.Form["Street"],
                Request.Form["Building"],
                Request.Form["House"],
                Request.Form["Floor"],
                Request.Form["Flat"]);
            LogHelper.WriteStatus(User, this, $"Added a new address for the abonent (id: {ID})");
            return Json(new { success = true });
        }

        [Route("Subscribers/UpdateAddress/{ID:int}")]
        [HttpPost]
        public IActionResult UpdateAddress(int ID)
        {
            // ID here is the address record's ID, not the abonent's, as the log line shows. The
            // same ten form fields are sent in the same order as in AddAddress.
            subscribersManager.UpdateAddress(
               ID,
                Request.Form["Name"],
                Request.Form["City"],
                Request.Form["ZipCode"],
                Request.Form["Area"],
                Request.Form["Street"],
                Request.Form["Building"],
                Request.Form["House"],
                Request.Form["Floor"],
                Request.Form["Flat"]);
            LogHelper.WriteStatus(User, this, $"Updated the address (id: {ID})");
            return Json(new { success = true });
        }

       

        [Route("Subscribers/GetDNPlans/{DNID:int}")]
        [HttpGet]
        public IActionResult GetDNPlans(int DNID)
        {
            var plans = subscribersManager.GetRatePlans();
            // The plan under key 1 is taken out of the choices offered in this section.
            // GetDNPlansTable keeps the full dictionary.
            if (plans.ContainsKey(1))
            {
                plans.Remove(1);
            }
            ViewBag.Plans = plans;
            ViewBag.DNID = DNID;
            return PartialView("DNPlansSection");
        }

        [Route("Subscribers/GetDNPlansTable/{ID:int}")]
        [HttpGet]
        public IActionResult GetDNPlansTable(int ID)
        {
            ViewBag.Plans = subscribersManager.GetRatePlans();
            return PartialView("~/Views/Subscribers/Tables/PlansTable.cshtml",
                subscribersManager.LoadPlansHistory(ID, false));
        }

        [Route("Subscribers/AddADNPlan/{DNID:int}")]
        [HttpPost]
        public IActionResult AddADNPlan(int DNID)
        {
            bool result = false;

            var fromStr = Request.Form["from"];
            // The "from" date is parsed before the plan is checked. The result reported below
            // reflects only whether the plan parsed.
            DateTime fromDate = DateTime.Parse(fromStr);

            var planStr = Request.Form["plan"];
            int planID;
            // success is true only if "plan" parses as an int. For example, "7" gives planID 7 and
            // the entry is stored, while "" or "abc" stores nothing and returns success false.
            result = Int32.TryParse(planStr, out planID);

            if (result)
            {
                subscribersManager.AddPlanToHistory(DNID, planID, fromDate, false);
                LogHelper.WriteStatus(User, this, $"Added a new rate plan for the dn: {DNID}");
            }

            return Json(new { success = result });
        }

        [Route("Subscribers/DeleteDNPlan")]
        [HttpPost]
        public IActionResult DeleteDNPlan(int[] ids)
        {
            // Each ID is deleted and logged separately. An empty array deletes nothing and still
            // returns success true.
            foreach (var id in ids)
            {
                subscribersManager.DeletePlan(id, false);
                LogHelper.WriteStatus(User, this, $"DN plan (id: {id}) deleted.");
            }
            return Json(new { success = true });
        }

        /// <summary>
        /// Looks up a single history entry by DN and entry ID. The JSON returns only the plan ID
        /// and start date, which are enough to fill an edit form.
        /// </summary>
        [Route("Subscribers/GetDNPlan/{DNID:int}/{ID:int}")]
        [HttpPost]
        public IActionResult GetDNPlan(int DNID, int ID)
        {
            var item = subscribersManager.GetPlan(DNID, ID, false);
            // A missing entry answers 404 rather than JSON with success false.
            if (item == null)
            {
                return NotFound();
            }
            return Json(new { success = true, plan = item.PlanId, fromDate = item.FromDate });
        }

        [Route("Subscribers/UpdateDNPlan/{ID:int}")]
        [HttpPost]
        public IActionResult UpdateDNPlan(int ID)
        {
            bool result = false;

            var fromStr = Request.Form["from"];
            DateTime fromDate = DateTime.Parse(fromStr);

            var planStr = Request.Form["plan"];
            int planID;
            result = Int32.TryParse(planStr, out planID);

            if (result)
            {
                // ID is the history entry's ID, and false passes the same DN flag that AddADNPlan
                // uses.
                subscribersManager.UpdatePlanInHistory(ID, planID, fromDate, false);
                LogHelper.WriteStatus(User, this, $"Updated the rate plan in the dn history {ID}");
            }

            return Json(new { success = result });
        }
        [Route("Subscribers/GetAbonentPlans")]
        [HttpGet]
        public IActionResult GetAbonentPlans()
        {
            // Uses the same key 1 removal as GetDNPlans, so both add forms offer the same plan
            // choices.
            var plans = subscribersManager.GetRatePlans();
            if (plans.ContainsKey(1))
            {
                plans.Remove(1);
            }
            ViewBag.Plans = plans;
            return PartialView("AbonentPlansSection");
        }


      

        /// <summary>
        /// This overload is reached through a separate route carrying the ID. It loads the history
        /// with the flag set to true, unlike the DN table, which passes false.
        /// </summary>
        [Route("Subscribers/GetAbonentPlans/{ID:int}")]
        [HttpGet]
        public IActionResult GetAbonentPlans( int ID)
        {
            ViewBag.Plans = subscribersManager.GetRatePlans();
            return PartialView("~/Views/Subscribers/Tables/PlansTable.cshtml", 
                subscribersManager.LoadPlansHistory(ID, true));
        }
}
}
