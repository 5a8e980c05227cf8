using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Contains contollers responsible for background tasks.
    /// </summary>
    [Authorize]
    public class BackgroundTasksController : TariscopeController
    {
        /// <summary>
        /// Icon for report task in inqueue state.
        /// </summary>
        private const string ICON_REPORT_QUEUE = "fas fa-clock";

        /// <summary>
        /// Icon for report task in processed state.
        /// </summary>
        private const string ICON_REPORT_PROCESSING = "fas fa-hourglass";

        /// <summary>
        /// Icon for complete report task success state.
        /// </summary>
        private const string ICON_REPORT_SUCCESS = "fas fa-check-circle";

        /// <summary>
        /// Icon for complete report task fail state.
        /// </summary>
        private const string ICON_REPORT_FAIL = "fas fa-times-circle";

        /// <summary>
        /// Icon for recharge task.
        /// </summary>
        private const string RECHARGE_ICON = "fas fa-phone-square";


        /// <summary>
        /// Blue color utilized in Web site styles.
        /// </summary>
        private const string COLOR_BLUE = "#0078D7";



        /// <summary>
        /// Yellow color utilized in Web site styles.
        /// </summary>
        private const string COLOR_YELLOW = "#FFB900";



        /// <summary>
        /// Green color utilized in Web site styles.
        /// </summary>
        private const string COLOR_GREEN = "#00CC6A";



        /// <summary>
        /// Red color utilized in Web site styles.
        /// </summary>
        private const string COLOR_RED = "#E74856";



        /// <summary>
        /// Hard link to javascript:void(0).
        /// </summary>
        private const string EMPTY_URL = "javascript:void(0);";



        /// <summary>
        /// Singleton of Main Server.
        /// </summary>
        private readonly MainServer mainServer;



        /// <summary>
        /// Singleton of Report Manager.
        /// </summary>
        private readonly ReportsManager reportsManager;



        /// <summary>
        /// Singleton of Recharge manager.
        /// </summary>
        private readonly RechargeManager rechargeManager;



        /// <summary>
        /// Initialize the BackgroundTasksController.
        /// </summary>
        /// <param name="mainServer">Injected Singleton of Main Server.</param>
        /// <param name="reportsManager">Injected Singleton of Report Manager.</param>
        /// <param name="rechargeManager">Injected Singleton of Recharge manager.</param>
        public BackgroundTasksController(MainServer mainServer, ReportsManager reportsManager, RechargeManager rechargeManager)
        {
            this.mainServer = mainServer;
            this.reportsManager = reportsManager;
            this.rechargeManager = rechargeManager;
        }



        /// <summary>
        /// Get all background tasks list.
        /// </summary>
        /// <returns>
        /// All background tasks list.
        /// </returns>
        [Route("BackgroundTasks")]
        [HttpPost]
        public IActionResult Index()
        {
            List<BackgroundTaskNotification> result = new();

            result.AddRange(GetReportTasks());

            result.AddRange(GetBackgroundRecharge());

            return Json(new Tuple<bool, List<BackgroundTaskNotification>>(true, result));
        }



        /// <summary>
        /// Get report tasks.
        /// </summary>
        /// <returns>
        /// Report tasks.
        /// </returns>
        [NonAction]
        private List<BackgroundTaskNotification> GetReportTasks()
        {
            List<BackgroundTaskNotification> result = new();

            List<ReportNotificationData> states = mainServer.GetReportsStates(User.Identity.Name);

            foreach (ReportNotificationData state in states)
            {
                BackgroundTaskNotification btn = new()
                {
                    Time = state.StateChangeTime.ToDateTime().ToShortDateString() + " " + state.StateChangeTime.ToDateTime().ToShortTimeString()
                };

                switch (state.State)
                {
                    case ReportStateType.Queue:
                        btn.Icon = ICON_REPORT_QUEUE;
                        btn.Link = EMPTY_URL;
                        btn.Color = COLOR_BLUE;
                        btn.Completed = false;
                        btn.Title = string.Format(Resource.ReportTaskInQueue, reportsManager.GetReportName(state.ReportFilePath));
                        break;
                    case ReportStateType.Processing:
                        btn.Icon = ICON_REPORT_PROCESSING;
                        btn.Link = EMPTY_URL;
                        btn.Color = COLOR_YELLOW;
                        btn.Completed = false;
                        btn.Title = string.Format(Resource.ReportTaskInProcessing, reportsManager.GetReportName(state.ReportFilePath));
                        break;
                    case ReportStateType.Completed:
                        btn.Icon = ICON_REPORT_SUCCESS;
                        btn.Link = "/Reporting/Show?RequestId=" + state.RequestId;
                        btn.Color = COLOR_GREEN;
                        btn.Completed = true;
                        btn.Title = string.Format(Resource.ReportTaskSuccess, reportsManager.GetReportName(state.ReportFilePath));
                        break;
                    case ReportStateType.Failed:
                        btn.Icon = ICON_REPORT_FAIL;
                        btn.Link = "/Reporting/Show?RequestId=" + state.RequestId;
                        btn.Color = COLOR_RED;
                        btn.Completed = true;
                        btn.Title = string.Format(Resource.ReportTaskFail, reportsManager.GetReportName(state.ReportFilePath));
                        break;
                }
                btn.Time = DateTime.Parse(btn.Time).ToLocalTime().ToString("g");
                result.Add(btn);
            }

            return result;
        }



        /// <summary>
        /// Get background recharge.
        /// </summary>
        /// <returns>
        /// Background recharge.
        /// </returns>
        [NonAction]
        private List<BackgroundTaskNotification> GetBackgroundRecharge()
        {
            List<BackgroundTaskNotification> result = new();

            if (rechargeManager.IsProcessRunning() || rechargeManager.IsProcessCompleted())
            {
                if (rechargeManager.IsMy(User.Identity.Name))
                {
                    result.Add(new BackgroundTaskNotification()
                    {
                        Link = EMPTY_URL,
                        Title = rechargeManager.IsProcessCompleted() ? Resource.RechargingCompleted : $"{Resource.Recharging}: {rechargeManager.GetProcessed()}/{rechargeManager.GetTotal()}",
                        Completed = rechargeManager.IsProcessCompleted(),
                        Time = rechargeManager.GetStartTime(),
                        Color = rechargeManager.IsProcessCompleted() ? COLOR_GREEN : COLOR_BLUE,
                        Icon = RECHARGE_ICON,
                        IsCancelButton = true,
                        PostCancel = rechargeManager.IsProcessCompleted() ? "/Database/CompleteRecharge" : "/Database/CancelRecharge"
                    });
                }
            }

            return result;
        }
    }
}
