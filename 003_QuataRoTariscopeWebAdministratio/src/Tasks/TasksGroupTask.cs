/*
 * Runs a group of other scheduler jobs, whose ids are listed comma-separated in the job's Tasks
 * field, in the mode chosen by ChainType. Each member job is created through TariscopeTaskFactory,
 * wired to this object's handlers and started, and its messages are forwarded with its id as a
 * prefix. Completion comes back through JobOnCompleted, which writes the shared Success field. It
 * then signals either the single EndEvent used by the one-at-a-time modes or the per-job events in
 * DictOfEndEvents used by RunTogether. The worker thread blocks on those events, so the group
 * completes only after the members it waited on have finished.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Extensions;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.DAL;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    internal class TasksGroupTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }
        public TariscopeTaskState State { get; set; }
        public Job CurrentTask { get; set; }
        public CancellationTokenSource TokenSource { get; set; }

        /// <summary>
        /// Holds the result of the most recently completed member. RunInternalJob resets it to
        /// false before each start and JobOnCompleted overwrites it, so it is only meaningful right
        /// after a wait returns.
        /// </summary>
        private bool Success = false;
        /// <summary>
        /// Holds the event of the member being waited on in the sequential modes; JobOnCompleted
        /// sets it and then clears the slot.
        /// </summary>
        private ManualResetEvent EndEvent;
        /// <summary>
        /// Holds RunTogether's events, keyed by the random value written into each member's
        /// LastResult.
        /// </summary>
        private Dictionary<string, ManualResetEvent> DictOfEndEvents;

        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        #region ITariscopeTask Methods

        public void SetMainService(ISchedulerService MainService)
        {
            this.MainService = MainService;
        }

        public void Start() // Method - public member of the class - запускает задачу в отдельном потоке
        {
            State = TariscopeTaskState.Running;
            TokenSource = new CancellationTokenSource();
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);
            State = TariscopeTaskState.Run;
            OnMessage?.Invoke(this, new TaskMessageEventArgs("start"));
        }

        public void Stop()
        {
            // Only this task's own token is cancelled, and the worker checks it once, when it
            // begins.
            State = TariscopeTaskState.Stopping;
            if (TokenSource != null)
                TokenSource.Cancel();
            State = TariscopeTaskState.Stop;
        }
        #endregion

        private void TaskThreadMethod(object state) // What the task should do in a separate thread
        {
            try
            {
                // проверить на остановку задачи
                var token = (CancellationToken)state;
                token.ThrowIfCancellationRequested();

                var JobIdsList = new List<Int32>();
                // Empty or non-integer entries are ignored, e.g. "4,,x,7" gives 4 and 7.
                foreach (var item in CurrentTask.Tasks.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (Int32.TryParse(item, out var id))
                        JobIdsList.Add(id);
                }

                if (JobIdsList.Count > 0)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks to run: {string.Join(", ", JobIdsList)}"));

                    // A ChainType outside these cases runs nothing and completes with Success
                    // still false.
                    switch (CurrentTask.ChainType)
                    {
                        case ChainTypeEnum.Independent:
                            Success = RunIndependent(JobIdsList);
                            break;
                        case ChainTypeEnum.Dependent:
                            Success = RunDependent(JobIdsList);
                            break;
                        case ChainTypeEnum.IndependentFeedback:
                            Success = RunIndependentWithFeedback(JobIdsList, CurrentTask.RerunAttempt);
                            break;
                        case ChainTypeEnum.DependentFeedback:
                            Success = RunDependentWithFeedback(JobIdsList, CurrentTask.RerunAttempt);
                            break;
                        case ChainTypeEnum.Together:
                            Success = RunTogether(JobIdsList);
                            break;
                    }
                }
                else
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"No tasks in a group to run"));

                // Also reached when no ids were parsed; the group then reports failure, because
                // Success is still false.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(Success));
            }
            catch (OperationCanceledException)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception ex)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Error executing a group of tasks: " + ex.Message, ex));
            }
        }

        #region Execution methods

        /// <summary>
        /// Execute tasks independently of each other and does not control their completion
        /// </summary>
        /// <param name="ids">Tasks list to execute</param>
        private bool RunIndependent(List<Int32> ids)
        {
            var connStr = MainService.ConnectionString;
            using var conn = MSSQL.GetNewConnection(connStr);

            foreach (var i in ids)
            {
                var jobs = Jobs.Instance(conn);
                // Details returns null for an id with no job, and each mode either skips that id
                // or stops on it.
                var item = jobs.Details(i);

                if (item == null)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks id: {i} not found, skipped."));
                    continue;
                }

                // Each member is still waited for before the next one starts, but its result is
                // ignored and the method returns true.
                RunInternalJobWithEndEvent(item);
            }

            return true;
        }

        /// <summary>
        /// Execute the tasks one at a time: the next one starts after the successful completion of the previous one
        /// </summary>
        /// <param name="ids">Tasks list to execute</param>
        private bool RunDependent(List<Int32> ids)
        {
            // Reset so that a missing first id makes the method return false.
            Success = false;
            var connStr = MainService.ConnectionString;
            using var conn = MSSQL.GetNewConnection(connStr);
            foreach (var i in ids)
            {
                var jobs = Jobs.Instance(conn);
                var item = jobs.Details(i);

                if (item == null)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks id: {i} not found. The next one will not be runned."));
                    break;
                }

                RunInternalJobWithEndEvent(item);
                if (!Success)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"The previous task failed. The next will not be runned."));
                    break;
                }
            }

            // Returns the outcome of the last member run. A missing id stops the chain but keeps
            // the outcome of the member before it.
            return Success;
        }

        /// <summary>
        /// Execute the tasks one at a time fixing their completion.
        /// </summary>
        /// <param name="ids">Tasks list to execute</param>
        /// <param name="attempts">The number of attempts at a task that failed</param>
        private bool RunIndependentWithFeedback(List<Int32> ids, int attempts)
        {
            var connStr = MainService.ConnectionString;
            using var conn = MSSQL.GetNewConnection(connStr);

            foreach (var i in ids)
            {
                var jobs = Jobs.Instance(conn);
                var item = jobs.Details(i);

                if (item == null)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks id: {i} not found, skipped."));
                    continue;
                }

                RunInternalJobWithEndEvent(item);
                // A failed member gets up to attempts reruns; whatever the outcome, the next
                // member runs and the method returns true.
                if (!Success)
                    RunInternalJobWithAttempts(item, attempts);
            }

            return true;
        }

        /// <summary>
        /// Execute the tasks one at a time fixing their completion.
        /// </summary>
        /// <param name="ids">Tasks list to execute</param>
        /// <param name="attempts">The number of attempts at a task that failed</param>
        private bool RunDependentWithFeedback(List<Int32> ids, Int32 attempts)
        {
            Success = false;
            var connStr = MainService.ConnectionString;
            using var _conn = MSSQL.GetNewConnection(connStr);

            foreach (var i in ids)
            {
                var jobs = Jobs.Instance(_conn);
                var item = jobs.Details(i);
                if (item == null)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks id: {i} not found. The next one will not be runned."));
                    break;
                }

                RunInternalJobWithEndEvent(item);
                if (!Success)
                {
                    RunInternalJobWithAttempts(item, attempts);
                    // A member that still fails after its reruns stops the chain, and false is
                    // returned.
                    if (!Success)
                    {
                        OnMessage?.Invoke(this, new TaskMessageEventArgs($@"The previous task failed. The next one will not be runned."));
                        break;
                    }
                }
            }

            return Success;
        }

        /// <summary>
        /// Execute all tasks simultaneously
        /// </summary>
        /// <param name="ids">Tasks list to execute</param>
        private bool RunTogether(List<Int32> ids)
        {
            DictOfEndEvents = new Dictionary<string, ManualResetEvent>();
            var connStr = MainService.ConnectionString;
            using var _conn = MSSQL.GetNewConnection(connStr);
            foreach (var i in ids)
            {
                var jobs = Jobs.Instance(_conn);
                var item = jobs.Details(i);

                if (item == null)
                {
                    OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks id: {i} not found, skipped."));
                    continue;
                }

                var endEvent = new ManualResetEvent(false);
                // Writes a fresh 32-character key (a Guid without dashes) into the job's
                // LastResult so that JobOnCompleted can find this member's event. The event is
                // registered before the job starts, so an early completion still finds it.
                item.LastResult = Guid.NewGuid().ToString().Replace("-", "");
                DictOfEndEvents.Add(item.LastResult, endEvent);
                OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Add {item.LastResult}"));

                // Started without waiting, so the members run at the same time.
                RunInternalJob(item);
            }

            var handles = DictOfEndEvents.Values.ToArray();
            // Blocks until every started member has signalled. Member results are not combined,
            // and true is returned.
            WaitHandle.WaitAll(handles);
            return true;
        }
        #endregion

        #region Additional methods

        /// <summary>
        /// Executes a series of tasks and does not wait for the results
        /// </summary>
        private void RunInternalJob(Job item)
        {
            // Reset before the start so that a true left over from an earlier member cannot be
            // read as this one's result.
            Success = false;
            var nested = TariscopeTaskFactory.Create(item);
            nested.SetMainService(MainService);
            nested.OnMessage += JobOnMessage;
            nested.OnCompleted += JobOnCompleted;
            // Start only queues the member, so its completion arrives later through
            // JobOnCompleted.
            nested.Start();
        }

        /// <summary>
        /// Executes a series of tasks and waits for the results
        /// </summary>
        private void RunInternalJobWithEndEvent(Job item)
        {
            var endEvent = new ManualResetEvent(false);
            // The slot is filled before the member starts, so a member that finishes at once still
            // sets this event. A ManualResetEvent stays signalled, so the wait below then returns
            // at once.
            EndEvent = endEvent;
            RunInternalJob(item);

            var waitHandles = new List<WaitHandle>(){
                    endEvent
                };
            WaitHandle.WaitAll(waitHandles.ToArray());
        }

        /// <summary>
        /// Performs a series of actions to execute a task several times
        /// </summary>
        private void RunInternalJobWithAttempts(Job item, int i)
        {
            // Decrements the counter before each rerun and checks it after, so attempts = 3 gives
            // at most three reruns, with messages showing 2, 1 and 0. Attempts of 0 or less still
            // give one rerun, and the loop ends early as soon as a rerun succeeds.
            while (!Success)
            {
                i--;
                OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Tasks (id: {item.ID}) restart. Attempts left: {i}"));
                RunInternalJobWithEndEvent(item);
                if (i <= 0)
                    break;
            }
        }
        #endregion

        #region InternalJob event handlers
        private void JobOnMessage(object sender, TaskMessageEventArgs e)
        {
            var task = sender as ITariscopeTask;
            // sender must be an ITariscopeTask; the message is raised again with this group as
            // sender.
            OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Internal task (id: {task.CurrentTask.ID}) message: {e.Message}"));
        }

        /// <summary>
        /// The member's mail call is awaited first, then Success is written, and only then are the
        /// events signalled. A waiting thread therefore sees this member's result and is released
        /// only after the mail call finishes.
        /// </summary>
        private async void JobOnCompleted(object sender, TaskCompletedEventArgs e)
        {
            var task = sender as ITariscopeTask;
            OnMessage?.Invoke(this, new TaskMessageEventArgs($@"Internal task (id: {task.CurrentTask.ID}) completed: {(e.IsSuccess ? "successfully" : "unsuccessfully")}"));

            await MainService.SendMessageAsync(task.CurrentTask.Email, task.CurrentTask.SendMail, task.CurrentTask.Subject, e.GetEmailBody(task.CurrentTask.Name));

            Success = e.IsSuccess;

            if (EndEvent != null)
            {
                EndEvent.Set(); // EndEvent signal
                // Cleared after signalling, so each EndEvent is set once and the next sequential
                // run installs its own.
                EndEvent = null;
            }

            // Members started outside RunTogether have no entry here, so only keys registered
            // there are signalled.
            if (DictOfEndEvents != null && DictOfEndEvents.ContainsKey(task.CurrentTask.LastResult))
            {
                DictOfEndEvents[task.CurrentTask.LastResult].Set();
            }
        }
        #endregion
    }
}
