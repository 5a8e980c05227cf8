/*
 * Unit tests for three scheduler helpers, with no database or hub: the factory that turns a job's
 * action into a task object, the next-run calculation for periodic jobs, and the report service's
 * grouping of subscribers by run data. Each test builds Job or ReportRunData objects directly and
 * checks only the returned values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Services;
using QuataRo.Tariscope.WebAdministration.Scheduler.Tasks;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tests
{
    public class TaskFactoryTests
    {
        [Fact]
        public void EachJobActionGetsItsTask()
        {
            // The expected task type for each action, where DifferentialBackup shares BackupTask
            // with FullBackup. An ActionTypeEnum value without an entry here makes
            // expected[action] below throw KeyNotFoundException, so this table must grow with the
            // enum.
            var expected = new Dictionary<ActionTypeEnum, Type>
            {
                { ActionTypeEnum.Report, typeof(ReportTask) },
                { ActionTypeEnum.FullBackup, typeof(BackupTask) },
                { ActionTypeEnum.DifferentialBackup, typeof(BackupTask) },
                { ActionTypeEnum.BackupCalls, typeof(ArchiveTask) },
                { ActionTypeEnum.UpdateCurrency, typeof(CurrencyUpdateTask) },
                { ActionTypeEnum.SynchronizeSubscribersAD, typeof(ADSyncTask) },
                { ActionTypeEnum.ChargeServices, typeof(ChargeServicesTask) },
                { ActionTypeEnum.Execute, typeof(ExecuteTask) },
                { ActionTypeEnum.Group, typeof(TasksGroupTask) },
                { ActionTypeEnum.Newsletter, typeof(NewsletterTask) },
            };

            foreach (ActionTypeEnum action in Enum.GetValues(typeof(ActionTypeEnum)))
            {
                var job = new Job { Action = action };
                var task = TariscopeTaskFactory.Create(job);
                Assert.IsType(expected[action], task);
                // Assert.Same requires the factory to keep the very Job instance it was given as
                // CurrentTask, not a copy.
                Assert.Same(job, task.CurrentTask);
            }

            // An action value outside the enum gives null from Create, not an exception.
            Assert.Null(TariscopeTaskFactory.Create(new Job { Action = (ActionTypeEnum)99 }));
        }

        [Fact]
        public void NextRunDateStepsWholePeriodsPastNowAndStartupJobsHaveNone()
        {
            // Worked example for every 2 hours from a start 5 h 30 min ago: start + 2 h is 3 h 30
            // min ago and start + 4 h is 1 h 30 min ago, while start + 6 h is 30 min ahead. That
            // is the first whole step past now, hence AddHours(6).
            var start = DateTime.Now.AddHours(-5).AddMinutes(-30);
            var next = NextRunDate.Get(new Job { Period = JobPeriodEnum.EveryHour, PeriodEvery = 2, NextDate = start });

            Assert.Equal(start.AddHours(6), next);
            // A job run on service start gets no next date, whatever NextDate holds.
            Assert.Null(NextRunDate.Get(new Job { Period = JobPeriodEnum.OnServiceStart, NextDate = start }));
        }

        [Fact]
        public void ReportBatchGroupsSubscribersSharingOneRunData()
        {
            var service = new ReportService(new ReportTask { CurrentTask = new Job() });
            var shared = new ReportRunData();
            var own = new ReportRunData();
            service.AddReportData(1, shared);
            service.AddReportData(2, shared);
            service.AddReportData(3, own);

            var batch = service.GetBatch().ToDictionary(x => x.Key, x => x.Value.ToList());

            // shared and own hold the same default values, yet they form two separate groups, so
            // the batch is keyed by instance and not by contents.
            Assert.Equal(2, batch.Count);
            Assert.Equal(new[] { 1, 2 }, batch[shared]);
            Assert.Equal(new[] { 3 }, batch[own]);
        }
    }
}
