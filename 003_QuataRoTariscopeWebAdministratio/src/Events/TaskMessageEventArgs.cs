using System;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Events
{
    public delegate void TaskMessageEventHandler(object sender, TaskMessageEventArgs e);

    /// <summary>
    /// A progress or error message from a running task, written to the scheduler log.
    /// </summary>
    public class TaskMessageEventArgs : EventArgs
    {
        public string Message { get; }

        public TaskMessageEventArgs(string Message)
        {
            this.Message = Message;
        }
    }
}
