/*
 * Serves the observer gRPC calls, gating most of them behind an awaited license check. When the
 * license is invalid, a call returns a response carrying only the InvalidLicense error and does
 * nothing else. Otherwise, each report call forwards its Report to the shared MainServer, tagged
 * with the ObserverReportEnum value that matches the call, and returns MainServer's response
 * unchanged. CallReceived also posts a NewCall event into MainServer's EventsBuffer before
 * reporting. Configuration reads and writes go through ObserverManager, which stores the
 * configuration as text; the wire form is UTF-8 bytes.
 */
using System.Threading.Tasks;
using Grpc.Core;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Server.Enums;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using System.Threading.Tasks.Dataflow;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;

namespace QuataRo.Tariscope.WebAdministration.Server.Observers
{
    public class ObserversService : Observers.ObserversBase
    {
        /// <summary>
        /// Receives every observer report and owns the EventsBuffer dataflow block that
        /// CallReceived posts into.
        /// </summary>
        private readonly MainServer mainServerStorage;
        private readonly LicenseService licenseService;
        private readonly ObserverManager observerManager;

        public ObserversService(MainServer mainServerStorage, LicenseService licenseService, ObserverManager observerManager)
        {
            this.mainServerStorage = mainServerStorage;
            this.licenseService = licenseService;
            this.observerManager = observerManager;
        }

        public override async Task<ReportResponse> Start(Report request, ServerCallContext context)
        {
            // The license is checked before any side effect, so a call rejected here never reaches
            // MainServer.
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }

            // ReportObserver builds the reply itself, so errors it reports come back to the
            // observer as they are.
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.ObserverStart);
        }

        public override async Task<ReportResponse> DatabaseConnect(Report request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.DBConnect);
        }

        public override async Task<ReportResponse> DatabaseDisconnect(Report request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.DBDisconnect);
        }

        public override async Task<ReportResponse> DatasourceConnect(Report request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.DSConnect);
        }

        public override async Task<ReportResponse> DatasourceDisconnect(Report request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.DSDisconnect);
        }

        public override async Task<ReportResponse> CdrReceived(Report request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
			}
            return mainServerStorage.ReportObserver(request, ObserverReportEnum.CDRReceived);
        }

        public override async Task<ReportResponse> CallReceived(CallReport request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ReportResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }

            // The event is posted before the report is forwarded. InstanceName is a fixed string
            // rather than the caller's instance, and DetailJson holds only the call id converted
            // to text.
            mainServerStorage.EventsBuffer.Post(new SubscriptionEvent
            {
                InstanceName = "TariscopHotelSystems",
                Event = new Streamer.Event()
                {
                    Type = EventType.NewCall,
                    DetailJson = request.CallId.ToString()
                }
            });
         
            // CallReport is reduced to a bare Report that carries only InstanceName. Its other
            // fields, including CallId, reach MainServer only through the event posted above.
            return mainServerStorage.ReportObserver(new Report
            {
                InstanceName = request.InstanceName
            }, ObserverReportEnum.CallReceived);
        }

        public override async Task<ConfigurationResponse> GetConfiguration(ConfigurationRequest request, ServerCallContext context)
        {
            if (!await licenseService.IsValid())
            {
                return new ConfigurationResponse
                {
                    Error = ErrorType.InvalidLicense
                };
            }

            // Looks up the stored configuration text by observer name.
            var config = observerManager.GetRemoteConfiguration(request.ObserverName);
            // A null, empty or whitespace-only result maps to ConfigurationNotFound, so a stored
            // value of "  " is reported as missing. Any other text is encoded as UTF-8 into
            // Config.
            return !string.IsNullOrWhiteSpace(config) ? new ConfigurationResponse()
            {
                Config = Google.Protobuf.ByteString.CopyFromUtf8(config)
            } : new ConfigurationResponse()
            {
                Error = ErrorType.ConfigurationNotFound
            };
        }

        /// <summary>
        /// Unlike the other handlers, this one does not check the license and does no awaiting, so
        /// it returns a completed task through Task.FromResult.
        /// </summary>
        public override Task<ConfigurationResponse> SetConfiguration(ConfigurationSetRequest request, ServerCallContext context)
        {
            observerManager.UpdateConfiguration(request.ObserverName, request.Config);
            // Whenever UpdateConfiguration returns without throwing, the reply is the UTF-8 bytes
            // of "success". An exception from UpdateConfiguration propagates to the gRPC call
            // instead.
            return Task.FromResult(new ConfigurationResponse()
            {
                Config = Google.Protobuf.ByteString.CopyFromUtf8("success")
            });
        }
    }
}
