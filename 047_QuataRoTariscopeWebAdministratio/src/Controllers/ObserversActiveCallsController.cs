/*
 * Serves an observer profile's active-calls screen: one GET returns the page with the profile
 * name, another returns the sorted call table as a partial view, and two POSTs change the sort
 * column or drop a call, each answering with JSON. Loading and dropping turn the route's profile
 * name into an equipment id through the observer manager's configuration. Sorting goes through the
 * active-calls manager, whose ReadCookies gets the request and response before its sort state is
 * read or changed.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Configuration;
using System;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// ServiceFilter takes its AccessMenuItems instance from dependency injection while TypeFilter
    /// builds LicenseOverflowGlobal itself; both, with the policy check, apply to every action
    /// here.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandobservers")]
    public class ObserversActiveCallsController : BaseManagementController
    {
        private readonly ObserversActiveCallsManager observersActiveCallManager;
        private readonly QuataRo.Tariscope.WebAdministration.Observer.Managers.ObserverManager observerManager;

        public ObserversActiveCallsController(ObserversActiveCallsManager observersActiveCallManager,
            QuataRo.Tariscope.WebAdministration.Observer.Managers.ObserverManager observerManager)
        {
            this.observersActiveCallManager = observersActiveCallManager;
            this.observerManager = observerManager;
        }

        [Route("Observers/ActiveCalls/{ProfileName}")]
        [HttpGet]
        public IActionResult ActiveCalls(string ProfileName)
        {
            this.ViewBag.ProfileName = ProfileName;
            return View("ActiveCalls");
        }

        [Route("Observers/LoadActiveCalls/{ProfileName}")]
        [HttpGet]
        public IActionResult LoadActiveCalls(string ProfileName)
        {
            this.observersActiveCallManager.ReadCookies(this.Request, this.Response);

            this.ViewBag.SortColName = observersActiveCallManager.SortColumnName;
            this.ViewBag.SortDir = observersActiveCallManager.IsAsc;

            // Load receives both the profile name and the profile's EquipmentId, and Sort runs on
            // its result after ReadCookies, the same point at which the sort column and direction
            // given to the view were read.
            List<TelephonyConnection> currentCalls = this.observersActiveCallManager.Sort(this.observersActiveCallManager.Load(ProfileName, observerManager.GetConfiguration(ProfileName).EquipmentId));

            return PartialView("ActiveCallsTable", currentCalls);
        }

        [Route("Observers/ActiveCalls/SetSort")]
        [HttpPost]
        public IActionResult ActiveCallsSetSort(string colName)
        {
            this.observersActiveCallManager.ReadCookies(this.Request, this.Response);
            this.observersActiveCallManager.SetSort(this.Response, colName);

            return this.Json(new { result = true });
        }

        [Route("Observers/ActiveCalls/Drop/{ProfileName}/{CallID}")]
        [HttpPost]
        public IActionResult DropActiveCall(string ProfileName, string CallID)
        {
            // Only the equipment id and call id reach DropCall; the status is logged after it
            // returns, so an exception from DropCall skips both the log and the result = true
            // reply.
            this.observersActiveCallManager.DropCall(observerManager.GetConfiguration(ProfileName).EquipmentId, CallID);
            LogHelper.WriteStatus(this.User, this, $"Try to drop call (id: {CallID}).");

            return this.Json(new { result = true });
        }
    }
}
