/*
 * An admin web controller that starts, stops and configures the fraud-detection (Guardian)
 * service. Index serves the page, and GetSvcInfo reports whether mainServer sees "TariscopFraud"
 * as online. Run and Stop drive the process through KestrelLauncher and keep
 * ServicesCareHostedService's service list in step. Settings reads a FraudProfile from the
 * Guardian config path, and SaveSettings normalizes the posted profile and writes it back to that
 * same path.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Fraud.Models;
using QuataRo.Tariscope.WebAdministration.Server.Services;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Every action needs the "adminandai" policy and also runs through the license filter and the
    /// FraudService filter.
    /// </summary>
    [Authorize(Policy = "adminandai")]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(FraudService))]
    public class FraudController : BaseManagementController
    {
        private readonly MainServer mainServer;

        private readonly KestrelLauncher kestrelLauncher;

        public FraudController(MainServer mainServer, KestrelLauncher kestrelLauncher)
        {
            this.mainServer = mainServer;
            this.kestrelLauncher = kestrelLauncher;
        }

        [Route("Fraud")]
        [HttpGet]
        public IActionResult Index()
        {
            return View();
        }

        [Route("Fraud/GetSvcInfo")]
        [HttpPost]
        public IActionResult GetSvcInfo()
        {
            return Json(new { status = mainServer.IsOnline("TariscopFraud") });
        }

        [Route("Fraud/Run")]
        [HttpPost]
        public IActionResult Run()
        {
            LogHelper.WriteStatus(User, this, "Run Guardian service.");
            // The launch comes first, and then the service is registered under "TS.GUARDIAN"; Stop
            // undoes both in the same order.
            kestrelLauncher.RunGuardian();
            ServicesCareHostedService.AddService("TS.GUARDIAN");
            return Json(new { status = true });
        }

        [Route("Fraud/Stop")]
        [HttpPost]
        public IActionResult Stop()
        {
            LogHelper.WriteStatus(User, this, "Stop Guardian service.");
            kestrelLauncher.StopGuardian();
            ServicesCareHostedService.RemoveService("TS.GUARDIAN");
            return Json(new { status = true });
        }

        [Route("Fraud/Settings")]
        [HttpGet]
        public IActionResult Settings()
        {
            // The form is editable only while the service is not online.
            ViewBag.Editable = !mainServer.IsOnline("TariscopFraud");
            var model = ConfigurationLoader.Load<FraudProfile>(TariscopeSettings.Configurations.GuardianConfigPath);
            return View(model);
        }

        [Route("Fraud/SaveSettings")]
        [HttpPost]
        public IActionResult SaveSettings(FraudProfile model)
        {
            // The connection string always comes from the application's own settings, so any value
            // posted in the form is replaced.
            model.ConnectionString = TariscopeSettings.Connection.ConnectionString;
            model.EmailAdresses = string.IsNullOrWhiteSpace(model.EmailAdresses) ? "" : model.EmailAdresses;
            model.EmailSubject = string.IsNullOrWhiteSpace(model.EmailSubject) ? "" : model.EmailSubject;
            // Blank or whitespace fields become "", so "  " turns into "", but a blank body falls
            // back to the "{body}" placeholder.
            model.EmailBody = string.IsNullOrWhiteSpace(model.EmailBody) ? "{body}" : model.EmailBody;
            model.Server = QuataRo.Fraud.Models.Enums.ServerType.MSSQL;
            model.Source = QuataRo.Fraud.Models.Enums.SourceType.Tariscope;
            model.AdditionalCodes = string.IsNullOrWhiteSpace(model.AdditionalCodes) ? "" : model.AdditionalCodes;
            // The whole profile overwrites the file that Settings loads.
            ConfigurationLoader.Save(TariscopeSettings.Configurations.GuardianConfigPath, model);
            LogHelper.WriteStatus(User, this, "Updated QuataRo Guardian settings.");
            return RedirectToAction("Index");
        }
    }
}
