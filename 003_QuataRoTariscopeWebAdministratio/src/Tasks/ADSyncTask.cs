/*
 * Runs an Active Directory synchronization job on a thread-pool thread. The scheduler sets
 * CurrentTask and the main service, then calls Start, which creates a cancellation source and
 * queues the worker; Stop cancels that source. The worker loads the sync profile named by the job
 * and runs the sync engine against the service's connection string. It relays the engine's
 * per-item errors through OnMessage and reports the outcome through OnCompleted as success,
 * "cancel" or an error message.
 */
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.Syncronization;
using System;
using System.Threading;


namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class ADSyncTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }

        public TariscopeTaskState State { get; set; }

        public QuataRo.Tariscope.DAL.Job CurrentTask { get; set; }

        public CancellationTokenSource TokenSource { get; set; }        
        
        #region Interface implementation

        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        /// <summary>
        /// Sets MainService property value
        /// </summary>
        /// <param name="MainService">Main schduler service object <see cref="ISchedulerService"/></param>
        public void SetMainService(ISchedulerService MainService)
        {
            this.MainService = MainService;
        }

        /// <summary>
        /// Stats new task thread
        /// </summary>
        public void Start()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("running"));
            // State becomes Run right after queueing, so Run means the work was queued, not that
            // it finished. Completion is reported only through OnCompleted.
            State = TariscopeTaskState.Running;

            /// create cancellation token source
            TokenSource = new CancellationTokenSource();

            /// execute action in thread. pass cancellation token
            ThreadPool.QueueUserWorkItem(TaskThreadMethod, TokenSource.Token);

            State = TariscopeTaskState.Run;

        }

        /// <summary>
        /// Stops running thread
        /// </summary>
        public void Stop()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("stopping"));
            State = TariscopeTaskState.Stopping;
            // If Stop is called before Start, TokenSource is null, so nothing is cancelled, but
            // State is still set to Stop.
            if (TokenSource != null)
            {
                TokenSource.Cancel();
            }
            State = TariscopeTaskState.Stop;
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Thread task method
        /// </summary>
        /// <param name="state">Cancellation token <see cref="CancellationToken"/>.</param>
        private void TaskThreadMethod(object state)
        {
            try
            {
                // Task code here
                var ct = (CancellationToken) state;
                // This is the worker's only cancellation check, and the engine is not given the
                // token. A cancel that arrives after this point does not interrupt the sync.
                ct.ThrowIfCancellationRequested();

                SyncronizeConfiguration ADSyncConfigurationRoot;
                try
                {
                    ADSyncConfigurationRoot = SyncronizeConfiguration.GetProfile(CurrentTask.ProfileName);

                }
                catch
                {
                    // Any failure while loading the profile, whatever its cause, is replaced by
                    // this fixed message and the original exception is dropped. The outer catch
                    // adds the "Active directory sync error: " prefix.
                    throw new Exception("Active Directory sync configuration file not found. Please use Tariscope Active Directory synchronization wizard first");
                }

                SyncronizeEngine engine = new SyncronizeEngine(MainService.ConnectionString,
                                                               ADSyncConfigurationRoot);

                // The handler is attached before SyncronizeRootEntries, so errors raised during
                // the sync reach OnMessage. Whether such an error stops the sync is up to the
                // engine.
                engine.ProcessError += SyncEngineProcessError;

                engine.SyncronizeRootEntries();              
                // Success is reported only when SyncronizeRootEntries returns without throwing.
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
            }
            catch (OperationCanceledException)
            {
                // OperationCanceledException derives from Exception, so this catch must come
                // before the general one to report "cancel".
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception error)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Active directory sync error: " + error.Message, error));
            }
        }

        private void SyncEngineProcessError(object sender, SyncronizationProgressEventArgs e)
        {
            // For example, e.Message "Access denied" and CurrentItem "user1" give "Active
            // directory sync error: Access denied, item: user1".
            OnMessage?.Invoke(this, new TaskMessageEventArgs("Active directory sync error: " + e.Message+", item: " + e.CurrentItem));
        }
        #endregion
    }
}
