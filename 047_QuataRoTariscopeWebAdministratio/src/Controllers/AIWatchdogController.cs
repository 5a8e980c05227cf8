/*
 * Provides the admin pages and AJAX endpoints for the watchdog service: status checks, start and
 * stop, and editing its settings. Status is read from MainServer under the name
 * "TariscopeWatchdog". Start and stop go through KestrelLauncher and also add or remove
 * "TS.WATCHDOG" in ServicesCareHostedService. Settings are loaded and saved as a
 * SilenceCycleProfile at TariscopeSettings.Configurations.WatchdogConfigPath. Access requires the
 * "adminandai" policy and the LicenseOverflowGlobal filter.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Share;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandai")]
    public class AIWatchdogController : BaseManagementController
    {
        private readonly MainServer mainServer;
        private readonly KestrelLauncher kestrelLauncher;
        private readonly DevicesManager devicesManager;
        public AIWatchdogController(DevicesManager devicesManager, MainServer mainServer, KestrelLauncher kestrelLauncher)
        {
            this.devicesManager = devicesManager;
            this.mainServer = mainServer;
            this.kestrelLauncher = kestrelLauncher;
        }

        /// <summary>
        /// AI: Watchdog index view
        /// </summary>
        [Route("AI/Watchdog")]
        [HttpGet]
        public IActionResult Index()
        {
            return View();
        }

        /// <summary>
        /// AJAX: Call for service status
        /// </summary>
        [Route("AI/Watchdog/GetSvcInfo")]
        [HttpPost]
        public IActionResult GetSvcInfo()
        {
            return Json(new { Online = mainServer.IsOnline("TariscopeWatchdog") });
        }

        /// <summary>
        /// AJAX: Call for run service
        /// </summary>
        [Route("AI/Watchdog/Run")]
        [HttpPost]
        public IActionResult Run()
        {
            // Each start is logged before the service is launched and then registered under
            // "TS.WATCHDOG"; Stop below reverses the same steps.
            LogHelper.WriteStatus(User, this, $"Run tariscope watchdog service.");
            kestrelLauncher.RunWatchdog();
            ServicesCareHostedService.AddService("TS.WATCHDOG");
            return Json(new { Success = true });
        }

        /// <summary>
        /// AJAX: Call for stop service
        /// </summary>
        [Route("AI/Watchdog/Stop")]
        [HttpPost]
        public IActionResult Stop()
        {
            LogHelper.WriteStatus(User, this, $"Stop tariscope watchdog service.");
            kestrelLauncher.StopWatchdog();
            ServicesCareHostedService.RemoveService("TS.WATCHDOG");
            return Json(new { Success = true });
        }

        /// <summary>
        /// AI: Watchdog settings
        /// </summary>
        [Route("AI/Watchdog/Settings")]
        [HttpGet]
        public IActionResult Settings()
        {
            // Editable is false while the watchdog reports online, and the provider list from
            // GetProviders(null) is handed to the settings view.
            ViewBag.Editable = !mainServer.IsOnline("TariscopeWatchdog");
            ViewBag.Providers = devicesManager.GetProviders(null);
            // With no view name given, the view that matches this action's name is rendered with
            // the loaded profile.
            return View(ConfigurationLoader.Load<SilenceCycleProfile>(
                    TariscopeSettings.Configurations.WatchdogConfigPath));
        }

        /// <summary>
        /// AJAX: Saving the watchdog's settings
        /// </summary>
        [Route("AI/SaveWatchdogSettings")]
        [HttpPost]
        public IActionResult SaveWatchdogSettings(SilenceCycleProfile model)
        {
            // The posted connection string is replaced with the server's own, and null or
            // whitespace email fields become "", e.g. "  " becomes "". An empty body becomes the
            // "{body}" placeholder, the same as for prediction settings.
            model.DatabaseConnectionString = TariscopeSettings.Connection.ConnectionString;
            model.EmailAdresses = string.IsNullOrWhiteSpace(model.EmailAdresses) ? "" : model.EmailAdresses;
            model.EmailSubject = string.IsNullOrWhiteSpace(model.EmailSubject) ? "" : model.EmailSubject;
            model.EmailBody = string.IsNullOrWhiteSpace(model.EmailBody) ? "{body}" : model.EmailBody;
            ConfigurationLoader.Save<SilenceCycleProfile>(TariscopeSettings.Configurations.WatchdogConfigPath, model);

            LogHelper.WriteStatus(User, this, $"Updated watchdog settings.");
            // After saving, the user is redirected to the watchdog main page.
            return RedirectToAction("Index");
        }
    }
}
