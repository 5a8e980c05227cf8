/*
 * Exposes the main server's report queue over gRPC: each method makes one MainServer call, wraps
 * the result in a reply message and completes at once through Task.FromResult. A posted report
 * arrives as JSON and is deserialized into ReportRunData, then queued. The returned ID is what
 * later calls use to read its run data, update or read its state and pop its result.
 */
using Google.Protobuf.WellKnownTypes;
using Grpc.Core;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Server.Reporter
{
    /// <summary>
    /// Server side of the report queue: the scheduler posts reports and reads their state, the
    /// reporter service reads the queued data and reports its progress.
    /// </summary>
    public class ReporterService : Reporter.ReporterBase
    {
        private readonly MainServer mainServer;

        public ReporterService(MainServer mainServer)
        {
            this.mainServer = mainServer;
        }

        public override Task<ReportIdMessage> UpdateState(UpdateStateRequest request, ServerCallContext context)
        {
            mainServer.UpdateReportState(request.Id, request.State);

            // The reply echoes the request's ID rather than anything read back from MainServer.
            return Task.FromResult(new ReportIdMessage() { Id = request.Id });
        }

        public override Task<ReportRunDataMessage> GetReportRunData(ReportIdMessage request, ServerCallContext context)
        {
            return Task.FromResult(new ReportRunDataMessage() { ReportRunDataJson = mainServer.GetReportRunData(request.Id) });
        }

        public override Task<GetUnprocessedResponse> GetUnprocessed(Empty request, ServerCallContext context)
        {
            var response = new GetUnprocessedResponse();
            response.Reports.AddRange(mainServer.GetUnprocessed());

            return Task.FromResult(response);
        }

        public override Task<ReportIdMessage> PostReport(ReportRunDataMessage request, ServerCallContext context)
        {
            // Malformed JSON throws from JsonConvert here, before anything reaches the queue.
            string id = mainServer.ReportQueue(JsonConvert.DeserializeObject<ReportRunData>(request.ReportRunDataJson));

            return Task.FromResult(new ReportIdMessage() { Id = id });
        }

        public override Task<ReportResponse> PopReport(ReportIdMessage request, ServerCallContext context)
        {
            // A null from ReportPop becomes an empty ReportResponse, so the client gets a message
            // with default fields instead of no reply; GetState does the same.
            return Task.FromResult(mainServer.ReportPop(request.Id) ?? new ReportResponse());
        }

        public override Task<ReportNotificationData> GetState(ReportIdMessage request, ServerCallContext context)
        {
            return Task.FromResult(mainServer.GetReportsState(request.Id) ?? new ReportNotificationData());
        }
    }
}
