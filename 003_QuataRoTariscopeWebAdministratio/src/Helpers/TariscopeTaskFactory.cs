/*
 * Maps a database job to the task object that runs it. Create switches on the job's action and
 * builds a new task on each call. It then attaches the job as the task's CurrentTask before
 * returning it. Actions with no matching case produce no task, so the caller gets null and must
 * check for it before starting anything.
 */
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Tasks;
using DAL = QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Helpers
{
    /// <summary>
    /// Makes the task that runs a job, by the job's action.
    /// </summary>
    internal static class TariscopeTaskFactory
    {
        /// <summary>
        /// The task for the job's action with the job set as its CurrentTask; null for an action no
        /// task runs.
        /// </summary>
        internal static ITariscopeTask Create(DAL.Job Job)
        {
            // Declared without a value so the compiler checks that every case that breaks out of
            // the switch has assigned it.
            ITariscopeTask task;
            switch (Job.Action)
            {
                case DAL.ActionTypeEnum.Report:
                    task = new ReportTask();
                    break;
                case DAL.ActionTypeEnum.FullBackup:
                // Both backup actions map to the same task class, which receives the job and, with
                // it, the action.
                case DAL.ActionTypeEnum.DifferentialBackup:
                    task = new BackupTask();
                    break;
                case DAL.ActionTypeEnum.BackupCalls:
                    task = new ArchiveTask();
                    break;
                case DAL.ActionTypeEnum.UpdateCurrency:
                    task = new CurrencyUpdateTask();
                    break;
                case DAL.ActionTypeEnum.SynchronizeSubscribersAD:
                    task = new ADSyncTask();
                    break;
                case DAL.ActionTypeEnum.ChargeServices:
                    task = new ChargeServicesTask();
                    break;
                case DAL.ActionTypeEnum.Execute:
                    task = new ExecuteTask();
                    break;
                case DAL.ActionTypeEnum.Group:
                    task = new TasksGroupTask();
                    break;
                case DAL.ActionTypeEnum.Newsletter:
                    task = new NewsletterTask();
                    break;
                // Returns before the assignment below, so for an unlisted action no task object is
                // created.
                default:
                    return null;
            }

            // The job is set after construction, in one place for all branches, so no task
            // constructor sees it.
            task.CurrentTask = Job;
            return task;
        }
    }
}
