/*
 * Moves records out of the database into an external file. The Start/Stop lifecycle is the same as
 * the other tasks. The worker resolves the folder and file name templates, creates the folder and
 * builds the filter text from the job. DataArchive writes the matching data to the file, and only
 * when that succeeds does DataRemove delete the records with the same filter. A failure in either
 * step is raised as an exception carrying that step's ErrorMessage. On every exit path, including
 * cancel, the finally block sets State back to Stop.
 */
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;
using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;
using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.Maintenance;
using System;
using System.IO;
using System.Threading;


namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class ArchiveTask : ITariscopeTask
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
            if (TokenSource != null)
            {
                TokenSource.Cancel();
            }
            State = TariscopeTaskState.Stop;
        }
        #endregion

        private void TaskThreadMethod(object state)
        {            
            try
            {
                var ct = (CancellationToken)state;
                ct.ThrowIfCancellationRequested(); 

                // Task code here
                string folder = PathHelper.ProcessTemplate(CurrentTask.FilePath, false, "");

                // The processed file name is joined onto the processed folder. The two
                // ProcessTemplate calls differ only in their boolean argument.
                string fileName = Path.Combine(folder, PathHelper.ProcessTemplate(CurrentTask.Filename, true, ""));

                // The folder must exist before the archive writes into it. CreateDirectory also
                // creates any missing parent folders.
                if (!Directory.Exists(folder))
                {
                    Directory.CreateDirectory(folder);
                }

                // The same filter text is used for both archiving and removal, so the removed rows
                // are the ones that were archived.
                string filterText = FilterManager.GetFilterText(CurrentTask);
                
                

                OnMessage.Invoke(this, new TaskMessageEventArgs($"Filter text: {filterText}"));


                DataArchive dataArchive = new DataArchive()
                {
                    ConnectionString = MainService.ConnectionString,
                    FilterText = filterText,
                    Filename = fileName
                };

                // Cancellation is checked only between steps. Once the archive or the removal has
                // started, it runs to its end.
                ct.ThrowIfCancellationRequested();


                // Removal runs only after the archive reports success, so data is never deleted
                // here unless it was first written to the file.
                if (dataArchive.Start())
                {
                    DataRemove dataRemove = new DataRemove()
                    {
                        ConnectionString = MainService.ConnectionString,
                        FilterText = filterText
                    };

                    ct.ThrowIfCancellationRequested(); 

                    if (dataRemove.Start())
                    {
                        OnMessage?.Invoke(this, new TaskMessageEventArgs("Data was moved to external file"));
                    }
                    else
                    {
                        // A removal failure also ends up in the general catch, so it is reported
                        // with the "Data archive error: " prefix too.
                        throw new Exception(dataRemove.ErrorMessage);
                    }                    
                }
                else
                {
                    throw new Exception(dataArchive.ErrorMessage);
                }


                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));
            }
            catch (OperationCanceledException)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }
            catch (Exception error)
            {                
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Data archive error: " + error.Message, error));
            }
            finally
            {                
                // Because this runs on every path, State is Stop after the worker ends, whether it
                // succeeded, was cancelled or failed.
                State = TariscopeTaskState.Stop;
            }
        }
    }
}
