/*
 * Razor view page whose model is a list of task models, combining framework helpers injected into
 * the page with three static converters that turn a task's period, action and status enum values
 * into display text from the Resource class. The injected properties are set by the view activator
 * before rendering. The converters share no state, so they can be called in any order.
 */
using System.Collections.Generic;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Razor.Internal;
using Microsoft.AspNetCore.Mvc.Rendering;
using Microsoft.AspNetCore.Mvc.ViewFeatures;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace AspNetCoreGeneratedDocument
{
    internal sealed partial class Views_TariscopeTasks_TasksTable : Microsoft.AspNetCore.Mvc.Razor.RazorPage<List<TariscopeTaskModel>>
    {
        /// <summary>
        /// Each [RazorInject] property is filled from dependency injection when the page is
        /// activated; the private setter keeps page code from replacing the service.
        /// </summary>
        [RazorInject]
        public IModelExpressionProvider ModelExpressionProvider { get; private set; }

        [RazorInject]
        public IUrlHelper Url { get; private set; }

        [RazorInject]
        public IViewComponentHelper Component { get; private set; }

        [RazorInject]
        public IJsonHelper Json { get; private set; }

        [RazorInject]
        public IHtmlHelper<List<TariscopeTaskModel>> Html { get; private set; }

        /// <summary>
        /// Maps a schedule period to its label by direct lookup; for example, EveryWeek returns
        /// Resource.JobPeriodWeekly and OnServiceStart returns Resource.JobPeriodOnStart.
        /// </summary>
        internal static string ToPeriodDescription(TaskPeriodEnum name)
        {
            switch (name)
            {
                case TaskPeriodEnum.Once: return Resource.JobPeriodOnce;
                case TaskPeriodEnum.EveryHour: return Resource.JobPeriodHour;
                case TaskPeriodEnum.EveryDay: return Resource.JobPeriodDaily;
                case TaskPeriodEnum.EveryWeek: return Resource.JobPeriodWeekly;
                case TaskPeriodEnum.EveryMonth: return Resource.JobPeriodMonthly;
                case TaskPeriodEnum.EveryYear: return Resource.JobPeriodYear;
                case TaskPeriodEnum.EveryMinute: return Resource.JobPeriodMinute;
                case TaskPeriodEnum.OnServiceStart: return Resource.JobPeriodOnStart;
                // Any unlisted value, such as an integer cast to the enum, yields an empty string
                // instead of throwing, so the caller gets blank text.
                default: return "";
            }
        }

        /// <summary>
        /// Maps a task action to its label; the two backup kinds stay distinct, with FullBackup
        /// giving JobActionFBackup and DifferentialBackup giving JobActionDBackup.
        /// </summary>
        internal static string ToActionDescription(TaskActionEnum action)
        {
            switch (action)
            {
                case TaskActionEnum.Report: return Resource.JobActionReport;
                case TaskActionEnum.FullBackup: return Resource.JobActionFBackup;
                case TaskActionEnum.DifferentialBackup: return Resource.JobActionDBackup;
                case TaskActionEnum.BackupCalls: return Resource.JobActionCalls;
                case TaskActionEnum.UpdateCurrency: return Resource.JobActionCurrency;
                case TaskActionEnum.SynchronizeSubscribersAD: return Resource.JobActionAD;
                case TaskActionEnum.ChargeServices: return Resource.JobActionCharge;
                case TaskActionEnum.Execute: return Resource.JobActionEXE;
                case TaskActionEnum.Group: return Resource.JobActionGroup;
                case TaskActionEnum.Newsletter: return Resource.JobActionNewsletter;
                default: return "";
            }
        }

        /// <summary>
        /// Only NotRunning, Running and Queued have labels here; any other status value falls
        /// through to the empty-string default.
        /// </summary>
        internal static string ToStatusDescription(TaskStatusEnum status)
        {
            switch (status)
            {
                case TaskStatusEnum.NotRunning: return Resource.JobStatusStop;
                case TaskStatusEnum.Running: return Resource.JobStatusStart;
                case TaskStatusEnum.Queued: return Resource.JobStatusQueued;
                default: return "";
            }
        }
    }
}
