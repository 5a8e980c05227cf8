/*
 * Computes the next time a periodic job is due by stepping its last scheduled date forward by
 * whole periods until it is no longer in the past. Jobs that run only at service start, and
 * unknown periods, get null, meaning no next run.
 */
using System;
using DAL = QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Helpers
{
    static class NextRunDate
    {
        internal static DateTime? Get(DAL.Job task)
        {
            // With no stored date the loop starts at midnight today, so it steps from today.
            var nextDate = task.NextDate ?? DateTime.Today;
            switch (task.Period)
            {
                // ReSharper disable once RedundantCaseLabel
                case DAL.JobPeriodEnum.OnServiceStart:
                default:
                    // An empty nullable tells the caller there is no next date.
                    return new DateTime?();
                case DAL.JobPeriodEnum.EveryMinute:
                    // Example: NextDate 10:00, PeriodEvery 15, now 10:40 steps 10:15, 10:30, 10:45
                    // and returns 10:45.
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddMinutes(task.PeriodEvery); }
                    break;
                case DAL.JobPeriodEnum.EveryHour:
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddHours(task.PeriodEvery); }
                    break;
                case DAL.JobPeriodEnum.EveryDay:
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddDays(task.PeriodEvery); }
                    break;
                case DAL.JobPeriodEnum.EveryWeek:
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddDays(7 * task.PeriodEvery); }
                    break;
                case DAL.JobPeriodEnum.EveryMonth:
                    // AddMonths clamps to the month's last day, so Jan 31 plus one month gives Feb
                    // 28 or 29, and later steps keep that smaller day.
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddMonths(task.PeriodEvery); }
                    break;
                case DAL.JobPeriodEnum.EveryYear:
                    while (DateTime.Now > nextDate) { nextDate = nextDate.AddYears(task.PeriodEvery); }
                    break;
            }

            // Because the loop stops once now is not later, the result is the first step at or
            // after the current time.
            return nextDate;
        }
    }
}
