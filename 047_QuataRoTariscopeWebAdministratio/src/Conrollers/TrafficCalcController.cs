/*
 * Serves the traffic calculation chart, keeping each user's chart state in the session between
 * posts. SetSettings stores the posted settings together with the data sources that
 * TrafficCalcManager builds from the chosen views and route IDs. Every other post action reads
 * those entries back, so SetSettings must run first in a session or they dereference null. The
 * navigation actions ask the manager to align, advance or step back a begin date for the stored
 * period, and only SetPeriod writes changed settings back. Get fills the manager's localized
 * period names, then requests chart data for the period starting at Begin.
 */
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Chart;
using QuataRo.Tariscope.WebAdministration.Resources;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public class TrafficCalcController :BaseManagementController
    {
        private readonly TrafficCalcManager trafficCalcManager;
        public TrafficCalcController(TrafficCalcManager trafficCalcManager)
        {
            this.trafficCalcManager = trafficCalcManager;
        }
        
        /// <summary>
        /// Both keys are written together in SetSettings and read by the later actions.
        /// </summary>
        const string CHART_SOURCES_KEY = "chart_sources_key";
        const string CHART_SETTINGS_KEY = "chart_settings_key";
        
        [Route("TariscopeViews/TrafficCalculation")]
        public IActionResult Index()
        {
            LogHelper.WriteStatus(User, this, "Start traffic calculation");
            return View();
        }
        [Route("TariscopeViews/TrafficCalculation/Setup")]
        [HttpPost]
        public IActionResult SetSettings([FromForm]ChartSettingsModel settings)
        {
            HttpContext.Session.Set(CHART_SETTINGS_KEY, settings);
            List<int> ids = new List<int>();
            // Empty or whitespace RoutesIDs leaves ids empty.
            if (!string.IsNullOrWhiteSpace(settings.RoutesIDs))
            {
                foreach(var id in settings.RoutesIDs.Split(','))
                {
                    int i;
                    // The TryParse result is ignored, so an unparsable piece adds 0: "3,x,7"
                    // yields 3, 0, 7, while " 5" still parses as 5 because surrounding spaces are
                    // allowed.
                    int.TryParse(id, out i);
                    ids.Add(i);
                }
            }
            // Sources are built once here and kept in session, so Get reuses them instead of
            // rebuilding them from the settings.
            HttpContext.Session.Set(CHART_SOURCES_KEY, trafficCalcManager.GetSources(settings.GetViews, ids));
            return Json(new { Success = true });
        }
        [Route("TariscopeViews/TrafficCalculation/GetStart")]
        [HttpPost]
        public IActionResult GetStartPeriod()
        {
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            return Json(new { Success = true, Begin = settings.Begin });
        }
        [Route("TariscopeViews/TrafficCalculation/GetGrafInfo")]
        [HttpPost]
        public IActionResult GetGrafInfo()
        {
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            // Period is sent as its numeric enum value, and Begin is realigned to the period start
            // without being saved.
            return Json(new { Success = true, Period = (int)settings.Period, Begin = trafficCalcManager.GetPeriodBegin(settings.Begin, settings.Period) });
        }
        [Route("TariscopeViews/TrafficCalculation/SetPeriod")]
        [HttpPost]
        public IActionResult SetPeriod(System.DateTime Begin, ChartPeriodEnum Period)
        {
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            settings.Period = Period;
            // The posted Begin is snapped to the start of the new period, and settings are stored
            // again so later navigation and Get calls use the changed period.
            settings.Begin = trafficCalcManager.GetPeriodBegin(Begin, settings.Period);
            HttpContext.Session.Set(CHART_SETTINGS_KEY, settings);
            return Json(new { Success = true, Begin = settings.Begin });
        }
        [Route("TariscopeViews/TrafficCalculation/GetNext")]
        [HttpPost]
        public IActionResult GetNextBegin(System.DateTime Begin)
        {
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            // Only the stored Period is used; the current position is the Begin the client posts.
            return Json(new { Success = true, Begin = trafficCalcManager.GetNextBegin( Begin, settings.Period) });
        }
        [Route("TariscopeViews/TrafficCalculation/GetPrev")]
        [HttpPost]
        public IActionResult GetPrevBegin(System.DateTime Begin)
        {
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            return Json(new { Success = true, Begin = trafficCalcManager.GetPrevBegin(Begin, settings.Period) });
        }
        [Route("TariscopeViews/TrafficCalculation/Get")]
        [HttpPost]
        public async Task<IActionResult> Get(System.DateTime Begin)
        {
            // Slots 0 to 5 are refilled on every request with resource strings for minute through
            // year, so the names are resolved from Resource before GetDataFor runs.
            trafficCalcManager.PeriodName[0] = Resource.TrafficCalculationPeriodOne_Minute;
            trafficCalcManager.PeriodName[1] = Resource.TrafficCalculationPeriodOne_Hour;
            trafficCalcManager.PeriodName[2] = Resource.TrafficCalculationPeriodOne_Day;
            trafficCalcManager.PeriodName[3] = Resource.TrafficCalculationPeriodOne_Week;
            trafficCalcManager.PeriodName[4] = Resource.TrafficCalculationPeriodOne_Month;
            trafficCalcManager.PeriodName[5] = Resource.TrafficCalculationPeriodOne_Year;
            var settings = HttpContext.Session.Get<ChartSettingsModel>(CHART_SETTINGS_KEY);
            var sources = HttpContext.Session.Get<ChartDataSourceCollectorModel>(CHART_SOURCES_KEY);
            // Begin comes from the client rather than from the stored settings, so the chart shows
            // whichever period the client has navigated to.
            ChartDataModel data = await trafficCalcManager.GetDataFor(Begin, sources, settings.Period);
            return Json(new { Success = true, Data = data });
        }
    }
}
