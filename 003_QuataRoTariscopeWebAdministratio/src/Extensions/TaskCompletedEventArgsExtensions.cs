using QuataRo.Tariscope.WebAdministration.Scheduler.Events;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Extensions
{
    public static class TaskCompletedEventArgsExtensions
    {
        /// <summary>
        /// The text of the completion mail and log line, e.g. "Task 'Backup' completed
        /// unsuccessfully: Backup error: disk full".
        /// </summary>
        public static string GetEmailBody(this TaskCompletedEventArgs e, string TaskName)
        {
            var body = $"Task '{TaskName}' completed {(e.IsSuccess ? "successfully" : "unsuccessfully")}";
            return string.IsNullOrWhiteSpace(e.Message) ? body : body + ": " + e.Message;
        }
    }
}
