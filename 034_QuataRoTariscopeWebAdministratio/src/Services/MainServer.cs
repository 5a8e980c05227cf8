/*
 * Holds the in-memory state shared by the gRPC endpoints: registered instances with their last
 * ping, observer health flags, queued reports with the owner emails waiting on them, and the open
 * event streams of subscribed instances. Register and Ping refresh timestamps that IsOnline and
 * GetObservers read back. ReportQueue stores a report under a new GUID and posts a GenerateReport
 * event through EventsBuffer, whose linked action block writes each event to the named instance's
 * stream. UpdateReportState moves a report through its states, GetReportsState reads it and
 * ReportPop removes it. Nothing is persisted, so a restart clears all registrations and reports.
 */
using Google.Protobuf.Collections;
using Google.Protobuf.WellKnownTypes;
using Newtonsoft.Json;

using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Mailer;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Server.Enums;
using QuataRo.Tariscope.WebAdministration.Server.Extensions;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;

using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Threading.Tasks.Dataflow;

namespace QuataRo.Tariscope.WebAdministration.Server.Services
{
    public class MainServer
    {        
        /// <summary>
        /// Maps an instance name to its open server stream. This plain dictionary is guarded by
        /// locking on itself and holds at most one writer per instance.
        /// </summary>
        public Dictionary<string, Grpc.Core.IServerStreamWriter<Streamer.Event>> SubscriberWritersMap { get; private set; }

        public BufferBlock<SubscriptionEvent> EventsBuffer { get; private set; }
        public BufferBlock<Reporter.Event> ReportsBuffer { get; private set; }

        /// <summary>
        /// Keyed by instance name. An entry lives from Register until Unregister and carries the
        /// time of the last Register or Ping.
        /// </summary>
        private readonly ConcurrentDictionary<string, ServiceInfo> Services;
        /// <summary>
        /// Holds only observer-type instances, keyed the same way. Their health flags and
        /// timestamps are set from the reports they send.
        /// </summary>
        private readonly ConcurrentDictionary<string, ObserverItem> Observers;
        /// <summary>
        /// Holds queued reports, keyed by the GUID string that ReportQueue returns.
        /// </summary>
        private readonly ConcurrentDictionary<string, Reporter.ReportResponse> Reports;
        /// <summary>
        /// Maps an owner email to the ids of that owner's reports still held. A list that becomes
        /// empty is removed.
        /// </summary>
        private readonly ConcurrentDictionary<string, List<string>> ReportUserNotify;

        public MainServer()
        {
            SubscriberWritersMap = new Dictionary<string, Grpc.Core.IServerStreamWriter<Streamer.Event>>();

            EventsBuffer = new BufferBlock<SubscriptionEvent>();
            ReportsBuffer = new BufferBlock<Reporter.Event>();

            Services = new ConcurrentDictionary<string, ServiceInfo>();
            Observers = new ConcurrentDictionary<string, ObserverItem>();
            Reports = new ConcurrentDictionary<string, Reporter.ReportResponse>();
            ReportUserNotify = new ConcurrentDictionary<string, List<string>>();

            // Posted events are sent, one at a time, to the stream of the instance they name.
            EventsBuffer.LinkTo(new ActionBlock<SubscriptionEvent>(SendEventAsync));
        }

        #region Streamer

        internal void AddSubscriber(string InstanceName, Grpc.Core.IServerStreamWriter<Streamer.Event> Writer)
        {
            // A new subscription replaces the previous writer, so later events go to the newest
            // stream.
            lock (SubscriberWritersMap)
                SubscriberWritersMap[InstanceName] = Writer;
        }

        internal void RemoveSubscriber(string InstanceName, Grpc.Core.IServerStreamWriter<Streamer.Event> Writer)
        {
            // The entry is removed only if the stored writer is this one. This keeps a stale
            // stream that ends after the instance has resubscribed from dropping the newer
            // subscription.
            lock (SubscriberWritersMap)
                if (SubscriberWritersMap.TryGetValue(InstanceName, out var current) && current == Writer)
                    SubscriberWritersMap.Remove(InstanceName);
        }

        private async Task SendEventAsync(SubscriptionEvent item)
        {
            Grpc.Core.IServerStreamWriter<Streamer.Event> writer;

            // The writer is read under the lock and written to outside it, so a slow stream cannot
            // block subscribing or unsubscribing.
            lock (SubscriberWritersMap)
                SubscriberWritersMap.TryGetValue(item.InstanceName, out writer);

            // An event for an instance that is not subscribed is dropped.
            if (writer == null)
                return;

            try
            {
                await writer.WriteAsync(item.Event);
            }
            catch
            {
                // A failed write drops the subscriber. The event is lost, not retried.
                RemoveSubscriber(item.InstanceName, writer);
            }
        }

        #endregion

        #region Service hub

        internal void RegisterService(RegisterRequest request)
        {
            // A new instance gets an entry. For a known instance only the last ping is refreshed,
            // and the service description stored first is kept.
            if (!Services.ContainsKey(request.TariscopeService.InstanceName))
            {
                Services.TryAdd(
                    request.TariscopeService.InstanceName,
                    new ServiceInfo()
                    {
                        TariscopeService = request.TariscopeService,
                        LastPing = Timestamp.FromDateTime(DateTime.UtcNow)
                    });
            }
            else
            {
                Services[request.TariscopeService.InstanceName].LastPing = Timestamp.FromDateTime(DateTime.UtcNow);
            }

            if(request.TariscopeService.ServiceType == ServiceType.Observer)
            {
                if (!Observers.ContainsKey(request.TariscopeService.InstanceName))
                {
                    Observers.TryAdd(
                        request.TariscopeService.InstanceName,
                        new ObserverItem()
                        {
                            InstanceName = request.TariscopeService.InstanceName,
                            Start = Timestamp.FromDateTime(DateTime.UtcNow)
                        });

                    // The add has already set Start for a first-time observer, so the refresh
                    // below is skipped.
                    return;
                }

                // A repeated registration of a known observer resets its Start time.
                Observers[request.TariscopeService.InstanceName].Start = Timestamp.FromDateTime(DateTime.UtcNow);
            }
        }

        internal void UnregisterService(UnregisterRequest request)
        {
            if (Services.ContainsKey(request.TariscopeService.InstanceName))
                Services.TryRemove(request.TariscopeService.InstanceName, out _);

            if(request.TariscopeService.ServiceType == ServiceType.Observer)
                if (Observers.ContainsKey(request.TariscopeService.InstanceName))
                    Observers.TryRemove(request.TariscopeService.InstanceName, out _);
        }

        internal PingResponse PingService(PingRequest request)
        {
            PingResponse response = new PingResponse();

            // An unknown instance gets NotRegistered, and no entry is created for it.
            if (!Services.ContainsKey(request.InstanceName))
            {
                response.Error = ErrorType.NotRegistered;
                return response;
            }

            Services[request.InstanceName].LastPing = Timestamp.FromDateTime(DateTime.UtcNow);
            response.Success = true;

            return response;
        }

        #endregion

        #region Observer

        internal Observers.ReportResponse ReportObserver(Observers.Report request, ObserverReportEnum ReportType)
        {
            if (Observers.ContainsKey(request.InstanceName))
            {
                // Every report from a known observer updates LastReport, including report types
                // the switch does not match.
                Observers[request.InstanceName].LastReport = Timestamp.FromDateTime(DateTime.UtcNow);

                switch (ReportType)
                {
                    case ObserverReportEnum.ObserverStart:
                        Observers[request.InstanceName].Start = Timestamp.FromDateTime(DateTime.UtcNow);
                        break;
                    case ObserverReportEnum.DBConnect:
                        Observers[request.InstanceName].IsDatabaseConnected = true;
                        break;
                    case ObserverReportEnum.DBDisconnect:
                        Observers[request.InstanceName].IsDatabaseConnected = false;
                        break;
                    case ObserverReportEnum.DSConnect:
                        Observers[request.InstanceName].IsDataSourceConnected = true;
                        break;
                    case ObserverReportEnum.DSDisconnect:
                        Observers[request.InstanceName].IsDataSourceConnected = false;
                        break;
                    case ObserverReportEnum.CDRReceived:
                        Observers[request.InstanceName].LastCdr = Timestamp.FromDateTime(DateTime.UtcNow);
                        break;
                    case ObserverReportEnum.CallReceived:
                        Observers[request.InstanceName].LastCall = Timestamp.FromDateTime(DateTime.UtcNow);
                        break;
                }

                return new Observers.ReportResponse() { Success = true };
            }

            return new Observers.ReportResponse() { Error = ErrorType.NotRegistered };
        }

        #endregion

        #region Reporter

        internal void UpdateReportState(string ReportId, ReportStateType NewState)
        {
            // An unknown id is ignored silently.
            if (Reports.ContainsKey(ReportId))
            {
                Reports[ReportId].State = NewState;
                Reports[ReportId].StateChangeTime = Timestamp.FromDateTime(DateTime.UtcNow);
            }
        }

        internal string GetReportRunData(string ReportId)
        {
            if (Reports.ContainsKey(ReportId))
                return Reports[ReportId].Data.ReportRunDataJson;

            // An unknown id gives an empty string, not null.
            return string.Empty;
        }

        internal List<string> GetUnprocessed()
        {
            List<string> Ids = new List<string>();

            // Only reports in the Processing state are returned; reports still in Queue are not
            // included.
            foreach (var kv in Reports.Where(x => x.Value.State == ReportStateType.Processing))
                Ids.Add(kv.Key);

            return Ids;
        }

        #endregion

        #region Mailer

        internal string[] CreateAttachmentFiles(RepeatedField<MailAttachments> atts)
        {
            string[] attachments = new string[atts.Count];

            for (int i = 0; i < atts.Count; i++)
            {
                // Each attachment gets its own temp path with the requested extension. The
                // returned array keeps the input order, and the caller must pass it to
                // ReleaseAttachmentFiles.
                string FileName = Path.ChangeExtension(Path.GetTempFileName(), atts[i].Extension);

                File.WriteAllBytes(FileName, atts[i].Content.ToByteArray());
                attachments[i] = FileName;
            }

            return attachments;
        }

        internal void ReleaseAttachmentFiles(params string[] files)
        {
            foreach (var file in files)
            {
                // Each file has its own try, so one failed delete does not stop the others.
                try
                {
                    File.Delete(file);
                }
                catch { }
            }
        }

        #endregion

        public List<ObserverItem> GetObservers()
        {
            var obs = Observers.Values.Select(x => x);

            // The items are the stored objects, so the copied LastPing stays on them. An observer
            // with no service entry keeps whatever LastPing it had before.
            foreach(var x in obs)
            {
                if (Services.ContainsKey(x.InstanceName))
                    x.LastPing = Services[x.InstanceName].LastPing;
            }

            return obs.ToList();
        }

        public bool IsOnline(string InstanceName)
        {
            var service = Services.Values.FirstOrDefault(x => x.TariscopeService.InstanceName == InstanceName);

            if (service == null)
                return false;

            // Subtracting two Timestamps gives a Duration, and Seconds holds its whole seconds.
            // For example, a ping 29.8 s ago gives 29 and counts as online; a ping 30.2 s ago
            // gives 30 and counts as offline.
            return (Timestamp.FromDateTime(DateTime.UtcNow) - service.LastPing).Seconds < 30;
        }

        /// <summary>
        /// NewCall is rejected with an exception. Additional is serialized to JSON, and when no
        /// value is given it becomes "null".
        /// </summary>
        public void PostServiceEvent<T>(string InstanceName, EventType Type, T Additional = default)
        {
            if (Type == EventType.NewCall)
                throw new Exception($"Not supported event type: {Type}");

            // The event is posted only when the instance currently has a writer; SendEventAsync
            // checks again when the event is sent.
            if (SubscriberWritersMap.ContainsKey(InstanceName))
            {
                EventsBuffer.Post(
                    new SubscriptionEvent()
                    {
                        InstanceName = InstanceName,
                        Event = new Streamer.Event()
                        {
                            Type = Type,
                            DetailJson = JsonConvert.SerializeObject(Additional)
                        }
                    });
            }
        }

        #region Reporter

        public string ReportQueue(ReportRunData model)
        {
            string ReportId = Guid.NewGuid().ToString();

            // A new report starts in Queue with its run data stored as JSON.
            Reports.TryAdd(
                ReportId,
                new Reporter.ReportResponse()
                {
                    Data = new ReportRunDataMessage()
                    {
                        ReportRunDataJson = JsonConvert.SerializeObject(model)
                    },
                    State = ReportStateType.Queue,
                    StateChangeTime = Timestamp.FromDateTime(DateTime.UtcNow)
                });

            // The report is tracked for its owner only when an owner email is given.
            if (!string.IsNullOrWhiteSpace(model.OwnerEmail))
            {
                if (ReportUserNotify.ContainsKey(model.OwnerEmail))
                {
                    ReportUserNotify[model.OwnerEmail].Add(ReportId);
                }
                else
                {
                    ReportUserNotify.TryAdd(
                        model.OwnerEmail,
                        new List<string>()
                        {
                            ReportId
                        });
                }
            }


            // The reporter gets its work as events under this fixed instance name, and DetailJson
            // here carries the bare report id, not JSON. If no writer is registered for that name
            // when the event is sent, the event is dropped and the report stays in Queue.
            EventsBuffer.Post(
                new SubscriptionEvent()
                {
                    InstanceName = "TariscopeReporter",
                    Event = new Streamer.Event()
                    {
                        Type = EventType.GenerateReport,
                        DetailJson = ReportId
                    }
                });


            return ReportId;
        }

        public List<ReportNotificationData> GetReportsStates(string Email)
        {
            List<ReportNotificationData> result = new List<ReportNotificationData>();

            // An unknown email gives an empty list. Ids whose reports have already been removed
            // are skipped.
            if (ReportUserNotify.ContainsKey(Email))
            {
                foreach (var reportId in ReportUserNotify[Email])
                {
                    var data = GetReportsState(reportId);

                    if (data != null)
                        result.Add(data);
                }
            }

            return result;
        }

        public ReportNotificationData GetReportsState(string Id)
        {
            if (Reports.ContainsKey(Id))
            {
                return new ReportNotificationData()
                {
                    RequestId = Id,
                    ReportFilePath = Reports[Id].Data.GetReportRunData().ReportFilePath,
                    State = Reports[Id].State,
                    StateChangeTime = Reports[Id].StateChangeTime
                };
            }

            return null;
        }

        /// <summary>
        /// Removes the id from this owner's list, dropping the list when it becomes empty, and then
        /// from Reports. Returns null when no report had that id.
        /// </summary>
        public Reporter.ReportResponse ReportPop(string Email, string RequestId)
        {
            if (ReportUserNotify.ContainsKey(Email))
            {
                ReportUserNotify[Email].Remove(RequestId);
                if (ReportUserNotify[Email].Count == 0)
                    ReportUserNotify.TryRemove(Email, out _);
            }
            
            Reporter.ReportResponse report = null;

            if (Reports.ContainsKey(RequestId))
                Reports.TryRemove(RequestId, out report);

            return report;
        }

        public Reporter.ReportResponse ReportPop(string RequestId)
        {
            // The owner is not given, so every owner's list is searched. Enumerating a
            // ConcurrentDictionary allows the removals made inside the loop.
            foreach (var kv in ReportUserNotify.Where(x => x.Value.Contains(RequestId)))
            {
                ReportUserNotify[kv.Key].Remove(RequestId);
                if (ReportUserNotify[kv.Key].Count == 0)
                    ReportUserNotify.TryRemove(kv.Key, out _);
            }

            Reporter.ReportResponse report = null;

            if (Reports.ContainsKey(RequestId))
                Reports.TryRemove(RequestId, out report);

            return report;
        }

        #endregion

        public Task<SendEmailResult> SendEmailAsync(string Destination, bool IncludeDefaultEmail, string Subject, string Body, params string[] Attachments)
        {
            try
            {
                // The configuration is loaded and decrypted on every call, so changes to the mail
                // settings apply to the next send.
                var conf = ConfigurationLoader.Load<MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                conf.Decrypt();

                // For example, Destination "a@x" with default "d@x" gives "a@x;d@x"; an empty
                // Destination with the default included gives "d@x"; an empty Destination without
                // it fails just below.
                if (string.IsNullOrWhiteSpace(Destination) && IncludeDefaultEmail)
                    Destination = conf.ToAddress;
                else if (IncludeDefaultEmail)
                    Destination = Destination + ";" + conf.ToAddress;

                if (string.IsNullOrWhiteSpace(Destination))
                {
                    return Task.FromResult(
                        new SendEmailResult()
                        {
                            IsSuccess = false,
                            Exception = new Exception("Empty destination field")
                        });
                }

                var mail = new Mailer.Mailer(conf);
                return mail.SendAsync(Destination, Subject, Body, Attachments);
            }
            catch(Exception ex)
            {
                // An exception from loading the configuration or building the mailer comes back as
                // a failed result instead of being thrown.
                return Task.FromResult(
                    new SendEmailResult()
                    {
                        IsSuccess = false,
                        Exception = ex
                    });
            }
        }
    }
}
