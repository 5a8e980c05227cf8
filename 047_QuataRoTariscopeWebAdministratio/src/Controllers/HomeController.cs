/*
 * Decides where a signed-in user lands and builds the status-and-news page and the about page.
 * Index only redirects: employees go to their own area, a fresh install with no nodes goes to the
 * device wizard, admins and dashboard owners go to the dashboard, and everyone else goes to News.
 * News reads license data from LicenseService, version data from VersionCheckerService and the
 * used subscriber count from the database. It turns these into ViewBag values for support, key
 * validity, the update offer and license usage, then loads news articles as the view model. About
 * passes the license data straight to its view.
 */
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Managers.DeviceWizard;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Globalization;
using System.Net.Mime;
using System.Net.Sockets;
using QuataRo.Shared.NewsFeed;

namespace QuataRo.Tariscope.WebAdministration.Controllers {

    /// <summary>
    /// Both attributes apply to every action here, so each request must be authenticated and pass
    /// the license filter first.
    /// </summary>
    [Authorize]
    [TypeFilter(typeof(LicenseFilter))]
    public class HomeController : TariscopeController {

        /// <summary>
        /// Static, so it is shared by all requests; each run of News overwrites it with the latest
        /// support end date.
        /// </summary>
        public static DateTime SUPPORT_EXPIRE;

        private readonly DeviceWizardManager deviceWizardManager;
        private readonly LicenseService licenseService;
        /// <summary>
        /// The {0} placeholder is left in the template; GetNews passes the current two-letter
        /// language code alongside it to the feed manager.
        /// </summary>
        private readonly string TariscopeNewsUri = "http://www.vendor.example/info/news.{0}.xml";

        public HomeController(DeviceWizardManager deviceWizardManager, LicenseService licenseService) {
            this.deviceWizardManager = deviceWizardManager;
            this.licenseService = licenseService;
        }

        [Route("Home")]
        public IActionResult Index() {
            // Checked first, so employees never reach the wizard or dashboard, whatever other
            // roles they hold.
            if (this.User.IsInRole("employee")) {
                return this.RedirectToAction("Index", "EmployeeArea");
            }

            // Both conditions must hold; an install that already has nodes, or is past its first
            // launch, skips the wizard.
            if (deviceWizardManager.IsZeroNodes() && deviceWizardManager.IsFirstLaunch()) {
                return this.RedirectToAction("Index", "DeviceWizard");
            }

            // Si no tiene permisos para ver la página del dashboard, redirigir a Home/News
            if (this.User.IsInRole("admin") || this.User.IsInRole("dashboardowner")) {
                return this.RedirectToAction("Index", "Dashboard");
            }
            
            return this.RedirectToAction("News", "Home");
        }

        [ServiceFilter(typeof(ManagementOnlyFilter))]
        [Route("News")]
        public async Task<IActionResult> News() {
            TariscopeInfo info = await licenseService.GetInfoAsync();
            ViewBag.RenewUrl = "http://www.vendor.example/" + System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName + "/buy.html";
            ViewBag.Version = VersionCheckerService.CurrentVersion.Version + " " + VersionCheckerService.CurrentVersion.ReleaseDate.ToShortDateString();
            ViewBag.LastVersion = VersionCheckerService.LastVersion.Version + " " + VersionCheckerService.LastVersion.ReleaseDate.ToShortDateString();
            ViewBag.SupportTo = info.SupportTo.ToShortDateString();
            SUPPORT_EXPIRE = info.SupportTo;
            ViewBag.SupportInfo = "";
            ViewBag.SupportInfoType = 0;
            // A support date of 1900-01-01 is shown as unknown; being in the past, it still falls
            // into the expired branch below, so SupportInfoType becomes 2.
            if (info.SupportTo == new DateTime(1900, 1, 1)) {
                ViewBag.SupportTo = Resource.CallTypeUnknown;
            }
            // SupportInfoType is 0 when more than a month is left, 1 within a month and 2 once
            // expired. Days counts whole days only: support ending in 10 days 5 hours gives 10.
            if ((info.SupportTo < DateTime.Now)) {
                ViewBag.SupportInfoType = 2;
            }
            else if ((info.SupportTo < DateTime.Now.AddMonths(1))) {
                ViewBag.SupportInfoType = 1;
                ViewBag.SupportInfo = (info.SupportTo - DateTime.Now).Days;
            }
            ViewBag.ValidTo = info.ValidTo.ToShortDateString();
            ViewBag.ValidToMessage = "";
            ViewBag.ValidToMessageType = 0;

            if (info.IsValid)
            {
                // Dates at or below 1900-01-01 or at or above 3000-01-01 mark a key without an end
                // date, which is shown as unlimited.
                if (info.ValidTo <= new DateTime(1900, 1, 1) || info.ValidTo >= new DateTime(3000, 1, 1))
                {
                    ViewBag.ValidTo = Resource.Unlimited;
                }

            }
            else
            {
                ViewBag.ValidToMessage = Resource.BadKey;
                ViewBag.ValidToMessageType = 1;
            }

            ViewBag.IsNewHere = false;
            // An update is offered only while support is active, the key is valid and the latest
            // version compares greater than the current one.
            if (ViewBag.SupportInfoType != 2 && ViewBag.ValidToMessageType != 1 && VersionCheckerService.LastVersion > VersionCheckerService.CurrentVersion)
            {
                ViewBag.IsNewHere = true;
                ViewBag.DownloadLink = VersionCheckerService.LastVersion.DownloadLink;
            }

            int AmountLicensed = info.AbonentsAmount;
            int AmountUsed = 0;

            using(SqlConnection conn = TariscopeSettings.Connection.GetConnection()) {
                // Provider licenses count used subscribers with a separate calculation; the
                // connection is disposed once the count is read.
                if (info.IsProvider) {
                    AmountUsed = DAL.Abonents.Instance(conn).CalculateAmountPro();
                } else {
                    AmountUsed = DAL.Abonents.Instance(conn).CalculateAmount();
                }
            }

            ViewBag.LicenseUsedTitle = string.Format(Resource.LicenseUsed, AmountUsed, AmountLicensed);
            // Integer division truncates: 2 used of 3 licensed gives 66.
            ViewBag.Percent = AmountUsed * 100 / AmountLicensed;

            // Thresholds: below 50 is success, 50 to 79 is warning, 80 and above is danger; 45 of
            // 100 gives success, 80 of 100 gives danger.
            if (ViewBag.Percent < 50)
            {
                ViewBag.ProgresColor = "success";
            }
            else
            {
                if (ViewBag.Percent < 80)
                {
                    ViewBag.ProgresColor = "warning";
                } else
                {
                    ViewBag.ProgresColor = "danger";
                }
            }

            if (AmountUsed == AmountLicensed)
            {
                ViewBag.ProgresMessage = Resource.LicenseReachedLimit;

            } else if (AmountUsed > AmountLicensed)
            {
                // Over the limit, for example 120 of 100, the color stays danger from the uncapped
                // 120, but the bar is capped at 100 and the text warns of a breach instead of
                // showing a percent.
                ViewBag.ProgresMessage = Resource.LicenseViolatingTerms;
                ViewBag.Percent = 100;
            } else
            {
                ViewBag.ProgresMessage = string.Format("{0}%", ViewBag.Percent);
            }
            
            List<Article> news = await GetNews();

            return View("Index", news);
        }

        [ServiceFilter(typeof(ManagementOnlyFilter))]
        [Route("About")]
        public async Task<IActionResult> About() {
            TariscopeInfo info = await licenseService.GetInfoAsync();
            return View(info);
        }

        [NonAction]
        private async Task<List<Article>> GetNews() {
            // The token source is disposed when the block ends, after the articles are fetched.
            using (CancellationTokenSource token = new CancellationTokenSource()) {
                NewsFeedManager feedManager = new NewsFeedManager(TariscopeNewsUri, CultureInfo.CurrentCulture.TwoLetterISOLanguageName);
                News news = await feedManager.GetNewsAsync(token.Token);

                // This list becomes the model of the Index view that News renders.
                return news.Articles;
            }
        }
    }
}
