/*
 * Serves the subscriber screens' requests about an abonent's charged services, personal costs,
 * contacts and auxiliary IDs by delegating every read and write to subscribersManager. Changing
 * actions return JSON of the form { result } and write a status log entry through LogHelper only
 * when the manager reports success. Read actions either return JSON with result set to true
 * alongside the fetched object, or render a partial view with the loaded rows as its model. Dates
 * come from the form fields "fromdt" and "todt" through DateTime.Parse, so a missing or malformed
 * value throws instead of producing a false result. Of these actions, only SaveContact and
 * SaveAuxID call CanManageAbonents.
 */
using System;
using System.Linq;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Options;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
        [Route("Subscribers/DeleteService/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteService(int ID)
        {
            var result = subscribersManager.DeleteChargedSvc(ID);

            // The log entry is written only on success, but the JSON carries the manager's result
            // either way, so the client sees failures too.
            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Abonent service (id: {ID}) was removed.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetService/{ID:int}")]
        [HttpPost]
        public IActionResult GetService(int ID)
        {
            // Result is always true here; whether the service exists shows only in what GetService
            // returns.
            return Json(new { result = true, service = subscribersManager.GetService(ID) });
        }

        /// <summary>
        /// The route says EditAssignedService while the method is AssignService; From, To and
        /// Description are not route segments, so they are bound from the request's form or query
        /// values.
        /// </summary>
        [Route("Subscribers/EditAssignedService/{ID:int}/{DNID:int}/{Amount:decimal}")]
        [HttpPost]
        public IActionResult AssignService(int ID, int DNID, decimal Amount, bool From, bool To, string Description)
        {
            // A null Description becomes an empty string before it reaches the manager.
            Description = Description ?? "";
            var dateTo = DateTime.Parse(Request.Form["todt"]);

            // A to-date in year 3000 is passed on exactly as parsed; any other to-date gets
            // 23:59:59 added, so a date-only value at midnight becomes the last second of that day
            // and the range includes the whole day.
            if (dateTo.Year != 3000)
            {
                TimeSpan time = new TimeSpan(23, 59, 59);
                dateTo = dateTo.Add(time);
            }

            // The from-date is not adjusted, so a date-only value starts at midnight of its day.
            var result = subscribersManager.EditSvc(ID, DNID, Amount, From, To, Description, DateTime.Parse(Request.Form["fromdt"]), dateTo);

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Abonent service (id: {ID}) was edit.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetPersonalCost/{ID:int}")]
        [HttpPost]
        public IActionResult GetPersonalCost(int ID)
        {
            var personalCost = subscribersManager.GetPersonalCost(ID);

            // When the manager returns no value, the text says no personal cost is assigned and
            // isNeedHide is true; otherwise the amount is formatted into the assigned-cost
            // resource string and isNeedHide is false.
            return Json(new
            {
                result = true,
                personalCost = personalCost.HasValue ? string.Format(Resources.Resource.PersonalCostassigned, personalCost.Value) : Resources.Resource.PersonalCostNotAssigned,
                isNeedHide = personalCost.HasValue ? false : true
            });
        }

        [Route("Subscribers/ResetPersonalCost/{ID:int}")]
        [HttpPost]
        public IActionResult ResetPersonalCost(int ID)
        {
            var result = subscribersManager.ResetPersonalCost(ID);

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Personal cost for abonent service (id: {ID}) was reset.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetPersonalCostHistoryLine/{ID:int}")]
        [HttpGet]
        public IActionResult GetPersonalCostHistoryLine(int ID)
        {
            // Loads the cost history for service ID, which becomes the model of the table partial
            // below.
            var personalCosts = subscribersManager.GetPersoanlCostHistoryLine(ID);

            return PartialView("~/Views/Subscribers/Tables/PersonalCostTable.cshtml", personalCosts);
        }

        [Route("Subscribers/DeletePersonalCost/{CostID:int}")]
        [HttpPost]
        public IActionResult DeletePersonalCost(int CostID)
        {
            var result = subscribersManager.DeletePersonalCost(CostID);

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Personal cost (id: {CostID}) was delete.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/AddPersonalCost/{ServiceID:int}/{Amount:decimal}")]
        [HttpPost]
        public IActionResult AddPersonalCost(int ServiceID, decimal Amount, bool IsFactor)
        {
            // IsFactor is passed through unchanged together with the amount, and the parsed
            // "fromdt" value is the start date given for the new cost.
            var result = subscribersManager.AddPersonalCost(ServiceID, Amount, IsFactor, DateTime.Parse(Request.Form["fromdt"]));

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Added a personal cost for an abonent service (id: {ServiceID}).");
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetPersonalCostInfo/{ID:int}")]
        [HttpPost]
        public IActionResult GetPersonalCostInfo(int ID)
        {
            var personalCost = subscribersManager.GetPersonalCostInfo(ID);

            // Result is always true; the personal cost object is returned as the manager gave it.
            return Json(new { result = true, personalCost });
        }

        [Route("Subscribers/EditPersonalCost/{ID:int}/{Amount:decimal}")]
        [HttpPost]
        public IActionResult EditPersonalCost(int ID, decimal Amount, bool IsFactor)
        {
            // Unlike AssignService, this edit takes only a from-date, with no end-of-day
            // adjustment.
            var result = subscribersManager.EditPersonalCost(ID, Amount, IsFactor, DateTime.Parse(Request.Form["fromdt"]));

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Personal cost (id: {ID}) was editing.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetContactsSection")]
        [HttpGet]
        public IActionResult GetContactsSection()
        {
            // Returns only the empty section markup; its rows are loaded separately through
            // LoadContacts.
            return PartialView("ContactsSection");
        }

        [Route("Subscribers/LoadContacts/{ID:int}")]
        [HttpGet]
        public IActionResult LoadContacts(int ID)
        {
            var contacts = subscribersManager.LoadContacts(ID);

            return PartialView("~/Views/Subscribers/Tables/ContactsTable.cshtml", contacts);
        }

        [Route("Subscribers/DeleteContact/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteContact(int ID)
        {
            var result = subscribersManager.DeleteContact(ID);

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Contact (id: {ID}) was deleting.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/SaveContact/{ID:int}/{AbonentID:int}")]
        [HttpPost]
        public IActionResult SaveContact(int ID, int AbonentID, string Contact, string Type, string Description)
        {
            // The rights check runs first, so a caller without rights gets 403 and neither the
            // edit nor the add is attempted.
            if (!CanManageAbonents(new[] { AbonentID })) return StatusCode(403);
            Description = Description ?? "";
            // Starts at false so the JSON reports failure unless one branch succeeds.
            var result = false;

            // A positive ID means an existing contact is edited and AbonentID only names whose rights
            // are checked; zero or a negative ID creates a new contact for AbonentID.
            if (ID > 0)
            {
                result = subscribersManager.EditContact(ID, Contact, Type, Description);

                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Contact (id: {ID}) was editing.");
                }
            }
            else
            {
                result = subscribersManager.AddContact(AbonentID, Contact, Type, Description);

                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Added a new contact for the abonent (id: {AbonentID}).");
                }
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetContact/{ID:int}")]
        [HttpPost]
        public IActionResult GetContact(int ID)
        {
            var ccontact = subscribersManager.GetContact(ID);

            // The client receives the contact under the property name ccontact, so renaming the
            // variable changes the JSON.
            return Json(new { result = true, ccontact });
        }

        [Route("Subscribers/GetAuxes")]
        [HttpGet]
        public IActionResult GetAuxes()
        {
            // The PBX list depends on the node ID kept in session under NODE_ID_KEY, so the
            // section's choices follow the node the user is working in.
            ViewBag.PBXs = subscribersManager.GetPBXs(HttpContext.Session.GetInt(NODE_ID_KEY));

            return PartialView("AuxIDSection");
        }

        [Route("Subscribers/LoadAuxIDs/{ID:int}")]
        [HttpGet]
        public IActionResult LoadAuxIDs(int ID)
        {
            // The table partial gets the same PBX list as the section, loaded again for this
            // request.
            ViewBag.PBXs = subscribersManager.GetPBXs(HttpContext.Session.GetInt(NODE_ID_KEY));
            var auxes = subscribersManager.LoadAuxiliaryIDs(ID);

            return PartialView("~/Views/Subscribers/Tables/AuxIDTable.cshtml", auxes);
        }

        [Route("Subscribers/GetMultiEditSection")]
        [HttpGet]
        public IActionResult GetMultiEditSection(string IDs)
        {

            // Collects the rate plans, privilege values and discount values that the multi-abonent
            // edit form needs.
            ViewBag.Plans = subscribersManager.GetRatePlans();

            var dicManager = new DictionaryManager();
            // A fresh DictionaryManager is created per request, and LoadDictionaries must run
            // before GetValues reads from it.
            dicManager.LoadDictionaries();

            // Only the Value of each dictionary entry is kept for the form.
            ViewBag.Privilege = dicManager.GetValues("privilegesinfo").Select(item => item.Value);
            ViewBag.Discount = dicManager.GetValues("privilegesdiscount").Select(item => item.Value);
            // IDs are handed to the view as the raw query string, without parsing or checking.
            ViewBag.IDs = IDs;
           
            return PartialView("~/Views/Subscribers/EditMultiAbonents.cshtml");
        }

        [Route("Subscribers/DeleteAuxID/{ID:int}")]
        [HttpPost]
        public IActionResult DeleteAuxID(int ID)
        {
            var result = subscribersManager.DeleteAuxID(ID);

            if (result is true)
            {
                LogHelper.WriteStatus(User, this, $"Aux ID (id: {ID}) was deleting.");
            }

            return Json(new { result });
        }

        [Route("Subscribers/SaveAuxID/{ID:int}/{AbonentID:int}/{PBXID:int}")]
        [HttpPost]
        public IActionResult SaveAuxID(int ID, int AbonentID, int PBXID, string AuxID, string Type, string Description)
        {
            // Same rights check as SaveContact: 403 before any change.
            if (!CanManageAbonents(new[] { AbonentID })) return StatusCode(403);
            Description = Description ?? "";
            var result = false;

            // As with contacts, a positive ID edits the existing aux ID and AbonentID is used only
            // for the rights check; otherwise a new aux ID is added for AbonentID on exchange PBXID.
            if (ID > 0)
            {
                // On edit, PBXID may move the aux ID to another exchange; AbonentID is not passed
                // to the manager.
                result = subscribersManager.EditAux(ID, PBXID, AuxID, Type, Description);

                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"AuxID (id: {ID}) was editing.");
                }
            }
            else
            {
                result = subscribersManager.AddAux(AbonentID, PBXID, AuxID, Type, Description);

                if (result)
                {
                    LogHelper.WriteStatus(User, this, $"Added a new aux id for the abonent (id: {AbonentID}).");
                }
            }

            return Json(new { result });
        }

        [Route("Subscribers/GetAuxID/{ID:int}")]
        [HttpPost]
        public IActionResult GetAuxID(int ID)
        {
            var auxID = subscribersManager.GetAuxID(ID);

            // Result is always true; a missing aux ID shows only in the returned auxID value.
            return Json(new { result = true, auxID });
        }
    }
}
