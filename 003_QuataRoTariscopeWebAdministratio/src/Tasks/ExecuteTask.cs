/*
 * Launches an external executable built from the job's FilePath and Filename templates, passing
 * FilterText as its command-line arguments. Start does not wait for the process. On a normal run,
 * success is reported from the process's Exited event. A missing file or a launch exception
 * reports a failed completion directly from Start. Stop detaches the Exited handler before killing
 * the process, so a stopped run reports only "cancel" and never a success.
 */
using System;
using System.Threading;
using System.Diagnostics;
using System.IO;

using QuataRo.Tariscope.WebAdministration.Scheduler.Helpers;

using QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces;
using QuataRo.Tariscope.WebAdministration.Scheduler.Enums;
using QuataRo.Tariscope.WebAdministration.Scheduler.Events;

using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Tasks
{
    class ExecuteTask : ITariscopeTask
    {
        public event TaskMessageEventHandler OnMessage;
        public event TaskCompletedEventHandler OnCompleted;

        public ISchedulerService MainService { get; set; }
        public TariscopeTaskState State { get; set; }
        public Job CurrentTask { get; set; }

        // internal needs
        public CancellationTokenSource TokenSource { get; set; }

        // must call to avoid memory leaks
        public void Dispose()
        {
            TokenSource?.Dispose();
        }

        private Process TaskProcess { get; set; }

        public void SetMainService(ISchedulerService MainService) 
        {
            this.MainService = MainService;
        }

        // starts the scheduler threads
        public void Start()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("running"));

            State = TariscopeTaskState.Running;

            try
            {
                // prepara il nome del processo da eseguire
                string SPath = PathHelper.ProcessTemplate(CurrentTask.FilePath, false);
                // The path and the name are expanded separately and then joined. If the expanded
                // name is a rooted path, Path.Combine returns it alone and ignores the path.
                string SName = PathHelper.ProcessTemplate(CurrentTask.Filename, true);
                string TheFilename = Path.Combine(SPath, SName);

                // verifico se il file esiste
                if (!File.Exists(TheFilename))
                {
                    OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "Executable file not found: '" + TheFilename + "'"));
                }
                else
                {
                    // creo la info partenza
                    ProcessStartInfo SI = new ProcessStartInfo();
                    SI.FileName = TheFilename;
                    // The arguments go to the process as one raw string with no quoting added.
                    SI.Arguments = CurrentTask.FilterText;

                    // avvio il processo esterno
                    TaskProcess = Process.Start(SI);
                    // Without this flag the Process object never raises Exited, and the task would
                    // never report completion.
                    TaskProcess.EnableRaisingEvents = true;
                    TaskProcess.Exited += TaskProcessExited;
                }

            }
            catch (Exception ex)
            {
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "External application failed to start: " + ex.Message, ex));
            }

            // Reached on every path through Start, including a missing file or a failed launch
            // that has already reported completion.
            State = TariscopeTaskState.Run;
        }

        // signal that the schedulazer threadshould be stopped
        public void Stop()
        {
            OnMessage?.Invoke(this, new TaskMessageEventArgs("stopping"));

            State = TariscopeTaskState.Stopping;

            if (TaskProcess != null)
            {
                // Detached before Kill so that the exit caused by the kill does not also raise a
                // successful completion.
                TaskProcess.Exited -= TaskProcessExited;
                TaskProcess.Kill();
                TaskProcess = null;
                OnCompleted?.Invoke(this, new TaskCompletedEventArgs(false, "cancel"));
            }

            State = TariscopeTaskState.Stop;
        }


        // handler per la terminazione dell'applicazione esterna
        private void TaskProcessExited(object sender, EventArgs e)
        {
            // Falls back to "NaN" when TaskProcess has already been cleared.
            OnMessage?.Invoke(this, new TaskMessageEventArgs("External application exited with code: " + (TaskProcess?.ExitCode.ToString() ?? "NaN")));
            OnCompleted?.Invoke(this, new TaskCompletedEventArgs(true));

            // Cleared so that a later Stop finds no process and does not report a second
            // completion.
            TaskProcess = null;
        }
    }
}
