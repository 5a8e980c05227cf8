/*
 * Serves the license pages: static views for the license, bad-key and rule-violation screens, a
 * key summary built from LicenseService data, and three activation pages. CurrentKey reads the
 * license info once and rewrites its Features, ValidToMessage and SupportToMessage for display
 * before passing it to the view. The activation actions share IsForbidden, which sends a non-admin
 * user to the access-denied page only while the license service reports a valid license.
 */
using System;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [IgnoreLicenseFilter]
    [ServiceFilter(typeof(AccessMenuItems))]
    public class LicenseController : BaseManagementController
    {
        private readonly UserManager<TariscopeUser> userManager;
        private readonly LicenseService licenseService;

        public LicenseController(UserManager<TariscopeUser> userManager, LicenseService licenseService)
        {
            this.userManager = userManager;
            this.licenseService = licenseService;
        }

        [Route("License")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("License/BadKey")]
        public IActionResult BadKey()
        {
            return View();
        }

        [Route("License/ViolationOfRules")]
        public IActionResult ViolationOfRules()
        {
            // The renew link is a fixed base address followed by the current culture's two-letter
            // language code, so the purchase page follows the UI language.
            ViewBag.RenewUrl = "http://www.vendor.example/" + System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName + "/buy.html";
            return View();
        }
        public async Task<IActionResult> CurrentKey()
        {
            var info = await licenseService.GetInfoAsync();
            // A "|"-separated feature string becomes one formatted sentence: for "a|b|c" the three
            // parts fill placeholders 0, 1 and 2 of the resource format, with empty segments from
            // doubled separators dropped first.
            if (info.Features.Contains("|"))
            {
                var features = info.Features.Split(new string[] { "|" }, StringSplitOptions.RemoveEmptyEntries);
                info.Features = string.Format(Resources.Resource.KeyFeaturesX0X1X2, features[0], features[1], features[2]);
            }
            DateTime date;
            date = info.ValidTo;
            if (info.IsValid)
            {
                // For a valid key, an expiry at or before 1900-01-01 or at or after 3000-01-01
                // counts as no expiry; any other date leaves ValidToMessage as the service set it.
                if ((date <= new DateTime(1900, 1, 1)) || (date >= new DateTime(3000, 1, 1)))
                    info.ValidToMessage = Resources.Resource.Unlimited;

            }
            else
                info.ValidToMessage = Resources.Resource.BadKey;
            date = info.SupportTo;
            // Only support dates that are already past get a message: exactly 1900-01-01 marks an
            // unknown end, and any other past date is shown in dd-MM-yyyy form.
            if (date <= DateTime.Now)
            {
                if (date == new DateTime(1900, 1, 1))
                    info.SupportToMessage = Resources.Resource.TerminateReasonUnknown;
                else
                    info.SupportToMessage = string.Format(Resources.Resource.SupportPeriodExpiredYouCannotUpgrade, date.ToString("dd-MM-yyyy"));
            }
            return View(info);
        }
        public async Task<IActionResult> ActivationRequest()
        {
            var fbd = await IsForbidden();
            if (fbd)
                return new RedirectResult(Request.Scheme + "://" + Request.Host.ToString() + "/Account/AccessDenied");

            return View();
        }
        public async Task<IActionResult> ActivationExistingKey()
        {
            var fbd = await IsForbidden();
            if (fbd)
                return new RedirectResult(Request.Scheme + "://" + Request.Host.ToString() + "/Account/AccessDenied");

            return View();
        }
        public async Task<IActionResult> ActivationRequestTrial()
        {
            var fbd = await IsForbidden();
            if (fbd)
                return new RedirectResult(Request.Scheme + "://" + Request.Host.ToString() + "/Account/AccessDenied");

            return View();
        }

        /// <summary>
        /// Returns true only when the license is valid and the signed-in user lacks the "admin"
        /// role; an invalid license, or any exception from the license or user lookups, gives
        /// false, so the activation page is shown.
        /// </summary>
        [NonAction]
        private async Task<bool> IsForbidden()
        {
            try
            {
                if (await licenseService.IsValid())
                {
                    var loginUser = await userManager.GetUserAsync(User);
                    return (!await userManager.IsInRoleAsync(loginUser, "admin"));
                }
            }
            catch
            {
            }
            return false;
        }
    }
}
