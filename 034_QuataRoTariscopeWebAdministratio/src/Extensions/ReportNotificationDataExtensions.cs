/*
 * Extends ReportRunDataMessage with a helper that parses its ReportRunDataJson text into a
 * ReportRunData object through Json.NET, freshly on each call.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;

namespace QuataRo.Tariscope.WebAdministration.Server.Extensions
{
    public static class ReportNotificationDataExtensions
    {
        public static ReportRunData GetReportRunData(this ReportRunDataMessage msg)
            => JsonConvert.DeserializeObject<ReportRunData>(msg.ReportRunDataJson);
    }
}
