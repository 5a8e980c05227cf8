using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using System.Threading.Tasks;
using Reporter = QuataRo.Tariscope.WebAdministration.Server.Reporter;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Interfaces
{
    /// <summary>
    /// What the scheduler service gives its tasks: the database connection received from the hub,
    /// mail through the hub, and the reporter's report queue.
    /// </summary>
    public interface ISchedulerService
    {
        string ConnectionString { get; }

        Task SendMessageAsync(string Address, bool IncludeDefaultAddress, string Subject, string Body);

        Task SendMessageAsync(string Address, string Subject, string Body, string AttachmentFile);

        Task<string> PostReport(ReportRunData data);

        Task<Reporter.ReportNotificationData> GetReportState(string ReportId);

        Task PopReport(string ReportId);
    }
}
