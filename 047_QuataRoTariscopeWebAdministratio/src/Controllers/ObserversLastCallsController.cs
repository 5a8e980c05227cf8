/*
 * Serves the last-calls screen of an observer, opened either for a local profile or for a PBX
 * given by numeric id. The two LastCalls pages hand the profile name and an ID to the view, and
 * the two LoadLastCalls partials return the sorted table. The local loader resolves the profile's
 * EquipmentId through the observer manager, while the remote one passes the PBX id straight to
 * Load. Sort state is kept by the last-calls manager, whose ReadCookies runs before that state is
 * read or set.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Configuration;
using System;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandobservers")]
    public class ObserversLastCallsController : BaseManagementController
    {
        private readonly ObserversLastCallsManager observersLastCallsManagers;
        private readonly QuataRo.Tariscope.WebAdministration.Observer.Managers.ObserverManager observerManager;

        public ObserversLastCallsController(ObserversLastCallsManager observersLastCallsManagers,
            QuataRo.Tariscope.WebAdministration.Observer.Managers.ObserverManager observerManager)
        {
            this.observersLastCallsManagers = observersLastCallsManagers;
            this.observerManager = observerManager;
        }

        [Route("Observers/LastCalls/{ProfileName}")]
        [HttpGet]
        public IActionResult LastCalls(string ProfileName)
        {
            this.ViewBag.ProfileName = ProfileName;
            // ID is -1 when the route has no PBX id; the overload below puts the route's PBXID
            // here instead.
            this.ViewBag.ID = -1;
            return View("LastCalls");
        }

        /// <summary>
        /// The :int constraint makes this route match only when the last segment parses as an
        /// integer, so a bare profile name falls to the one-segment overload above.
        /// </summary>
        [Route("Observers/LastCalls/{ProfileName}/{PBXID:int}")]
        [HttpGet]
        public IActionResult LastCalls(string ProfileName, int PBXID)
        {
            this.ViewBag.ProfileName = ProfileName;
            this.ViewBag.ID = PBXID;
            return View("LastCalls");
        }

        [Route("Observers/LoadLastCalls/Local/{ProfileName}")]
        [HttpGet]
        public IActionResult LoadLastCalls(string ProfileName)
        {
            this.observersLastCallsManagers.ReadCookies(this.Request, this.Response);

            this.ViewBag.SortColName = this.observersLastCallsManagers.SortColumnName;
            this.ViewBag.SortDir = this.observersLastCallsManagers.IsAsc;

            return PartialView("LastCallsTable", this.observersLastCallsManagers.Sort(this.observersLastCallsManagers.Load(observerManager.GetConfiguration(ProfileName).EquipmentId)));
        }

        /// <summary>
        /// The route's PBX id goes to Load as is, with no profile lookup, whereas the local action
        /// passes the EquipmentId from the profile's configuration.
        /// </summary>
        [Route("Observers/LoadLastCalls/Remote/{PBXID:int}")]
        [HttpGet]
        public IActionResult LoadLastCalls(int PBXID)
        {
            this.observersLastCallsManagers.ReadCookies(this.Request, this.Response);

            this.ViewBag.SortColName = this.observersLastCallsManagers.SortColumnName;
            this.ViewBag.SortDir = this.observersLastCallsManagers.IsAsc;

            return PartialView("LastCallsTable", this.observersLastCallsManagers.Sort(this.observersLastCallsManagers.Load(PBXID)));
        }

        [Route("Observers/LastCalls/SetSort")]
        [HttpPost]
        public IActionResult LastCallsSetSort(string colName)
        {
            this.observersLastCallsManagers.ReadCookies(this.Request, this.Response);
            // SetSort gets the response only after ReadCookies has run on the same request, and
            // the reply is result = true whenever neither call throws.
            this.observersLastCallsManagers.SetSort(this.Response, colName);

            return this.Json(new { result = true });
        }
    }
}
