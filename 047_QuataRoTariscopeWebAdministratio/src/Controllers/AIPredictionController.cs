/*
 * Provides the admin pages and AJAX endpoints for the prediction service: status checks, start and
 * stop, editing its settings, and viewing its report of abnormal abonents. Status is read from
 * MainServer under the name "TariscopPrediction", while start and stop go through KestrelLauncher
 * and also add or remove "TS.FORECASTING" in ServicesCareHostedService. Settings are loaded and
 * saved as a PredictionProfile at TariscopeSettings.Configurations.PredictionConfigPath. The
 * report table comes from PredictionsManager, whose sort state must be read from the request
 * cookies before it is used or changed.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.AI;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Share;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Every action needs the "adminandai" policy and passes both license filters; unlike
    /// AIWatchdogController, this controller also applies LicenseProviderOnly.
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(LicenseProviderOnly))]
    [Authorize(Policy = "adminandai")]
    public class AIPredictionController : BaseManagementController
    {
        private readonly MainServer mainServer;
        private readonly KestrelLauncher kestrelLauncher;
        private readonly PredictionsManager predictionsManager;
        private readonly CurrencyRatesManager currencyRatesManager;
        private readonly IHttpContextAccessor accessor;
        public AIPredictionController(MainServer mainServer, KestrelLauncher kestrelLauncher, PredictionsManager predictionsManager, CurrencyRatesManager currencyRatesManager, IHttpContextAccessor accessor)
        {
            this.mainServer = mainServer;
            this.kestrelLauncher = kestrelLauncher;
            this.predictionsManager = predictionsManager;
            this.currencyRatesManager = currencyRatesManager;
            this.accessor = accessor;
        }

        /// <summary>
        /// GET: AI/Prediction
        /// </summary>
        [Route("AI/Prediction")]
        [HttpGet]
        public IActionResult Index()
        {
            return View();
        }

        /// <summary>
        /// GET: AI/Prediction/Settings
        /// </summary>
        [Route("AI/Prediction/Settings")]
        [HttpGet]
        public IActionResult PredictionSettings()
        {
            // The settings view gets Editable false whenever the prediction service reports
            // online, and true otherwise.
            ViewBag.Editable = !mainServer.IsOnline("TariscopPrediction");
            // Currency rates are loaded on each request, before the main currency name is read
            // from the same manager.
            currencyRatesManager.LoadCurrencyRates();
            ViewBag.MainCurrency = currencyRatesManager.GetMainCurrencyRateName();
            return View("PredictionSettings", ConfigurationLoader.Load<PredictionProfile>(
                    TariscopeSettings.Configurations.PredictionConfigPath));
        }

        /// <summary>
        /// POST: AI/Prediction/GetSvcInfo
        /// </summary>
        [Route("AI/Prediction/GetSvcInfo")]
        [HttpPost]
        public IActionResult GetSvcInfo()
        {
            return Json(new { Online = mainServer.IsOnline("TariscopPrediction") });
        }

        /// <summary>
        /// POST: AI/Prediction/Run
        /// </summary>
        [Route("AI/Prediction/Run")]
        [HttpPost]
        public IActionResult Run()
        {
            LogHelper.WriteStatus(User, this, $"Run tariscope prediction service.");
            kestrelLauncher.RunForecasting();
            ServicesCareHostedService.AddService("TS.FORECASTING");
            return Json(new { Success = true });
        }

        /// <summary>
        /// POST: AI/Prediction/Stop
        /// </summary>
        [Route("AI/Prediction/Stop")]
        [HttpPost]
        public IActionResult Stop()
        {
            LogHelper.WriteStatus(User, this, $"Stop tariscope prediction service.");
            kestrelLauncher.StopForecasting();
            ServicesCareHostedService.RemoveService("TS.FORECASTING");
            return Json(new { Success = true });
        }

        /// <summary>
        /// POST: AI/Prediction/Settings/Save
        /// </summary>
        [Route("AI/Prediction/Settings/Save")]
        [HttpPost]
        public IActionResult SavePredictionSettings(PredictionProfile model)
        {
            // The connection string is always replaced with the server's own, so any value posted
            // in the form for it is dropped.
            model.DatabaseConnectionString = TariscopeSettings.Connection.ConnectionString;
            // Null or whitespace email fields are stored as empty strings rather than null, e.g. "
            // " becomes ""; an empty body instead falls back to the "{body}" placeholder.
            model.EmailAdresses = string.IsNullOrWhiteSpace(model.EmailAdresses) ? "" : model.EmailAdresses;
            model.EmailSubject = string.IsNullOrWhiteSpace(model.EmailSubject) ? "" : model.EmailSubject;
            model.EmailBody = string.IsNullOrWhiteSpace(model.EmailBody) ? "{body}" : model.EmailBody;
            ConfigurationLoader.Save<PredictionProfile>(TariscopeSettings.Configurations.PredictionConfigPath, model);

            LogHelper.WriteStatus(User, this, $"Updated prediciton settings.");
            // After saving, the user lands on the prediction main page, not back on the settings
            // page.
            return RedirectToAction("Index");
        }

        /// <summary>
        /// GET: AI/Prediction/Report
        /// </summary>
        [Route("AI/Prediction/Report")]
        [HttpGet]
        public IActionResult PredictionReport()
        {
            var rptDateTime = predictionsManager.GetLastReportDate();
            // GetLastReportDate returns a nullable date; when it is null, HasReport is false and
            // no Date is set for the view.
            if (rptDateTime != null)
            {
                ViewBag.HasReport = true;
                ViewBag.Date = rptDateTime.Value.ToShortDateString();
            }
            else
                ViewBag.HasReport = false;

            return View("PredictionResult");
        }

        /// <summary>
        /// POST: AI/Prediction/SetSort
        /// </summary>
        [Route("AI/Prediction/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The cookies are read first so SetSort works from the current sort state; SetSort
            // then writes the new state to the response.
            predictionsManager.ReadCookies(Request, Response);
            predictionsManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        /// <summary>
        /// GET: AI/Prediction/ReportAbonents
        /// </summary>
        [Route("AI/Prediction/ReportAbonents")]
        [HttpGet]
        public IActionResult ReportAbonents(string search)
        {
            // Reading the cookies first fills SortColumnName and IsAsc, which the ViewBag lines
            // below pass to the table.
            predictionsManager.ReadCookies(Request, Response);
            ViewBag.columnArray = predictionsManager.GetTableColumns();
            ViewBag.SortColName = predictionsManager.SortColumnName;
            ViewBag.SortDir = predictionsManager.IsAsc;
            // Rows are fetched, then filtered by the search text, and the filtered result is
            // sorted.
            return PartialView("AbnormalAbonentsTable",
                predictionsManager.Sort(
                    predictionsManager.Search(
                        predictionsManager.GetAbnormalAbonents(), search)));
        }

        /// <summary>
        /// POST: AI/Prediction/RemoveAbnormal
        /// </summary>
        [Route("AI/Prediction/RemoveAbnormal/{Id:int}")]
        [HttpPost]
        public IActionResult RemoveAbnormal(int Id)
        {
            predictionsManager.RemoveAbnormal(Id);

            // An Id above zero is logged as the removal of one abonent; zero or a negative Id is
            // logged as clearing the whole list, and the same Id is passed to RemoveAbnormal.
            LogHelper.WriteStatus(User, this, 
                Id > 0 ? 
                $"Removed an abnormal abonent (id: {Id}) from the list"
                : $"List of abnormal abonents has cleared.");
            return Json(new { Success = true });
        }
    }
}
