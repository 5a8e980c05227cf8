/*
 * Serves the signed-in user's personal-area account pages. An index view shows the user's own
 * record, and four endpoints return data for a chosen year and month: one as JSON and three as
 * partial HTML tables. Every action passes User.ID from the base controller, plus the route's Year
 * and Month where present, to the injected AccountsSummaryManager. All five actions carry the same
 * NotFound("EnableAccount") attribute.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaAccountController : BasePersonalAreaController
    {
        private readonly AccountsSummaryManager accountsSummaryManager;
        public PersonalAreaAccountController(AccountsSummaryManager accountsSummaryManager, IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            this.accountsSummaryManager = accountsSummaryManager;
        }

        [Route("PersonalArea/PersonalData/Account")]
        [NotFound("EnableAccount")]
        public IActionResult Index()
        {
            // The model is looked up by the current user's ID only, so a user never chooses whose
            // record is shown.
            return View(accountsSummaryManager.GetAbonent(User.ID));
        }

        /// <summary>
        /// Unlike the three table endpoints, this one accepts only POST.
        /// </summary>
        [Route("PersonalArea/PersonalData/Account/GetAccountSummary/{Year}/{Month}")]
        [HttpPost]
        [NotFound("EnableAccount")]
        public IActionResult GetAccountSummary(int Year, int Month)
        {
            var accountSummary = accountsSummaryManager.GetAccountSummary(User.ID, Year, Month);
            // success is false when the manager returns null for that month; accountSummary is
            // still sent, as null, so the client only needs to test the flag.
            return Json(new
            {
                success = accountSummary != null,
                accountSummary
            });
        }

        [Route("PersonalArea/PersonalData/Account/GetMonthSummaryCharges/{Year}/{Month}")]
        [HttpGet]
        [NotFound("EnableAccount")]
        public IActionResult GetMonthSummaryCharges(int Year, int Month)
        {
            // An absolute view path is used because the table views live under AccountSummary, not
            // under this controller's own view folder.
            return PartialView("~/Views/AccountSummary/MonthSummaryChargesTable.cshtml", accountsSummaryManager.SummaryCharges(User.ID, Year, Month));
        }

        [Route("PersonalArea/PersonalData/Account/GetMonthDetails/{Year}/{Month}")]
        [HttpGet]
        [NotFound("EnableAccount")]
        public IActionResult GetMonthDetails(int Year, int Month)
        {
            return PartialView("~/Views/AccountSummary/MonthDetailsTable.cshtml", accountsSummaryManager.MonthDetails(User.ID, Year, Month));
        }

        [Route("PersonalArea/PersonalData/Account/GetCallsAndTraffic/{Year}/{Month}")]
        [HttpGet]
        [NotFound("EnableAccount")]
        public IActionResult GetCallsAndTraffic(int Year, int Month)
        {
            // Builds an ID-to-name lookup for the view from a new CategoriesManager on each call;
            // ToDictionary throws if two categories share an ID.
            ViewBag.Categories = new CategoriesManager().LoadAllCategories().Select(item => new
            {
                item.ID,
                item.Name
            }).ToDictionary(x => x.ID, x => x.Name);
            return PartialView("~/Views/AccountSummary/CallsAndTrafficUsed.cshtml", accountsSummaryManager.CallsTraficUsed(User.ID, Year, Month));
        }
    }
}
