using System;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Events
{
    public delegate void TaskCompletedEventHandler(object sender, TaskCompletedEventArgs e);

    /// <summary>
    /// The outcome of a task: success, and for a failure its reason ("cancel" when stopped) and the
    /// exception that caused it, if any.
    /// </summary>
    public class TaskCompletedEventArgs : EventArgs
    {
        public bool IsSuccess { get; }

        public string Message { get; }

        public Exception Error { get; }

        public TaskCompletedEventArgs(bool IsSuccess, string Message = null, Exception Error = null)
        {
            this.IsSuccess = IsSuccess;
            this.Message = Message;
            this.Error = Error;
        }
    }
}
