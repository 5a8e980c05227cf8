/*
 * Runs as a hosted background worker that registers with the main server over gRPC, receives
 * report-generation requests and runs each report on a thread-pool thread. StartAsync creates the
 * clients and registers, retrying every 20 seconds until registration yields the database
 * connection string. It then queues the reports the server lists as unprocessed, subscribes to the
 * event stream, checks the database and starts a ping timer. Event requests start only while
 * ActiveThreadsCount is below MaxThreadsCount; the rest go to a stack that a background loop
 * drains. A one-minute timer stops that loop once it has found nothing to drain.
 */
using Grpc.Core;
using Grpc.Net.Client;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Events;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Shared;
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Net.Http;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Reporting.Engines;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using Google.Protobuf.WellKnownTypes;

namespace QuataRo.Tariscope.WebAdministration.Reporter.Services
{
    public class ReporterService : IHostedService, IDisposable
    {
        private GrpcChannel Channel { get; set; }
        private QuataRo.Tariscope.WebAdministration.Server.Hub.Hub.HubClient HubClient { get; set; }
        private Streamer.StreamerClient EventsClient { get; set; }

        private QuataRo.Tariscope.WebAdministration.Server.Reporter.Reporter.ReporterClient ReporterClient { get; set; }

        private Subscriber Subscriber;
        /// <summary>
        /// Cancelled and replaced on each resubscribe so that the earlier Subscribe call is told to
        /// stop.
        /// </summary>
        private CancellationTokenSource SubscriptionCancel;
        /// <summary>
        /// Holds the awaitable of the subscription loop started by SubscribeToEvents.
        /// </summary>
        private ConfiguredTaskAwaitable awaiter;

        /// <summary>
        /// Received at registration; used for the database check and passed to every report run.
        /// </summary>
        private string ConnectionString { get; set; }

        private Timer PingTimer;
        /// <summary>
        /// 20 000 ms, used both as the registration retry delay and as the ping and database check
        /// period.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20 * 1000;
        /// <summary>
        /// Last known database state, so ConnectDatabase logs only when the state changes.
        /// </summary>
        private bool IsDatabaseAvailable = false;

        /// <summary>
        /// One instance is passed to every ReportEngine run, across threads.
        /// </summary>
        private readonly ConstantManager ConstantManager = new ConstantManager();

        private object threadLocker = new object();
        private object bufferCheckTaskLocker = new object();
        /// <summary>
        /// Half the processor count, at least 1: 8 cores give 4, and 1 core gives 1/2 = 0, raised
        /// to 1.
        /// </summary>
        private readonly int MaxThreadsCount = Math.Max(1, Environment.ProcessorCount / 2);
        /// <summary>
        /// Incremented after a report is queued and decremented in ReporterThreadMethod's finally
        /// block.
        /// </summary>
        private int ActiveThreadsCount { get; set; }

        public async Task StartAsync(CancellationToken cancellationToken)
        {
            // Created before the subscription exists, because TryStartNewThread may push into it.
            reportsBuffer = new ConcurrentStack<string>();

            // Created disarmed; it is first armed at the end of StartAsync.
            PingTimer = new Timer(PingTimerElapsed);
            InitClients();
            
            // Returns only after registration succeeds, so StartAsync waits for the main server.
            await RegisterOnServer();

            // Reports queued here skip the MaxThreadsCount check but are still counted in
            // ActiveThreadsCount.
            await GetUnprocessed();

            InitSubscriber();

            ConnectDatabase();
            // One-shot timer; PingTimerElapsed re-arms it after each run.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        public async Task StopAsync(CancellationToken cancellationToken)
        {
            Subscriber.Unsubscribe();
            await Channel.ShutdownAsync();

            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            BufferCheckTimer?.Change(Timeout.Infinite, Timeout.Infinite);

            // Ends BufferCheckMethod's loop if one is running.
            tokenSource?.Cancel();
        }

        public void Dispose()
        {
            Channel?.Dispose();
            PingTimer?.Dispose();
            BufferCheckTimer?.Dispose();
            checkBufferTask?.Dispose();
        }

        /// <summary>
        /// State moves Processing, then Completed or Failed. Empty run data returns early and
        /// leaves the state unchanged.
        /// </summary>
        private void ProcessReport(object state)
        {
            // The state object is the report id string.
            string reportId = (string)state;

            Logger.Status("Start to process report with request: " + reportId);

            var response = ReporterClient.GetReportRunData(new ReportIdMessage
            {
                Id = reportId
            });

            if (string.IsNullOrEmpty(response.ReportRunDataJson))
                return;

            ReporterClient.UpdateState(new UpdateStateRequest
            {
                Id = reportId,
                State = ReportStateType.Processing
            });

            // Runs synchronously on this worker thread with the registration connection string. An
            // exception here skips the next update and is handled in ReporterThreadMethod.
            bool result = new ReportEngine().Start(ConstantManager, JsonConvert.DeserializeObject<ReportRunData>(response.ReportRunDataJson), ConnectionString);

            ReporterClient.UpdateState(new UpdateStateRequest
            {
                Id = reportId,
                State = result ? ReportStateType.Completed : ReportStateType.Failed
            });

            Logger.Status("Completed to process report with request: " + reportId + " - " + (result ? "success" : "fail"));

        }

        #region - Buffer -
        /// <summary>
        /// 60 000 ms without finding buffered work before the drain loop is stopped.
        /// </summary>
        private readonly int BUFFER_CHECK_INTERVAL = 60 * 1000;

        /// <summary>
        /// LIFO, so the most recently buffered request is tried first.
        /// </summary>
        private ConcurrentStack<string> reportsBuffer;

        private System.Threading.Tasks.Task checkBufferTask;
        private CancellationTokenSource tokenSource;
        private CancellationToken reportBufferToken;
        private Timer BufferCheckTimer;

        /// <summary>
        /// Called only when checkBufferTask is null. It arms the shutdown timer and starts the
        /// drain loop with a fresh token.
        /// </summary>
        private void InitReportBufferCheck()
        {
            BufferCheckTimer = new Timer(BufferCheckTimerElapsed);
            BufferCheckTimer.Change(BUFFER_CHECK_INTERVAL, Timeout.Infinite);

            tokenSource = new CancellationTokenSource();
            reportBufferToken = tokenSource.Token;
            // The token passed here only keeps the task from starting if it is already cancelled;
            // the loop itself polls reportBufferToken.
            checkBufferTask = System.Threading.Tasks.Task.Run(BufferCheckMethod, reportBufferToken);
        }
        #endregion

        private void InitClients()
        {
            // One channel to MainUrl is shared by the hub and reporter clients, and later by the
            // streamer client.
            Channel = GrpcChannel.ForAddress(Program.MainUrl, new GrpcChannelOptions
            {
                HttpHandler = new HttpClientHandler()
            });
            HubClient = new Server.Hub.Hub.HubClient(Channel);
            ReporterClient = new Server.Reporter.Reporter.ReporterClient(Channel);
        }

        private void InitSubscriber()
        {
            EventsClient = new Streamer.StreamerClient(Channel);

            Subscriber = new Subscriber(EventsClient);
            Subscriber.OnEvent += SubscriberOnEvent;
            SubscribeToEvents();
        }

        private void SubscribeToEvents()
        {
            Logger.Status("Subscribe to main server requests.");

            // Stops any earlier subscription before a resubscribe after re-registration.
            if (SubscriptionCancel != null)
                SubscriptionCancel.Cancel();

            SubscriptionCancel = new CancellationTokenSource();

            // Not awaited, so the caller returns at once while the subscription runs. The name
            // matches the registered instance name.
            awaiter = Task.Run(async () =>
            {
                await Subscriber.Subscribe("TariscopeReporter", SubscriptionCancel.Token);

            }).ConfigureAwait(false);
        }

        private async Task RegisterOnServer()
        {
            bool Connected = false;

            // Only a Success response ends the loop. Every failure, including RPC exceptions,
            // waits 20 s before the next try.
            while (!Connected)
            {
                try
                {

                    var response = await HubClient.RegisterAsync(new QuataRo.Tariscope.WebAdministration.Server.Hub.RegisterRequest
                    {
                        TariscopeService = new QuataRo.Tariscope.WebAdministration.Server.Hub.TariscopeService
                        {
                            ServiceType = Server.ServiceType.Reporter,
                            InstanceName = "TariscopeReporter"
                        }
                    });

                    // Both None and Error count as failures.
                    switch (response.ResultCase)
                    {
                        case Server.Hub.RegisterResponse.ResultOneofCase.None:
                            Logger.Error("Failed to register the reporter due to error: internal error");
                            Connected = false;
                            break;

                        case Server.Hub.RegisterResponse.ResultOneofCase.Error:
                            await ErrorHandler(response.Error, "register");
                            Connected = false;
                            break;

                        case Server.Hub.RegisterResponse.ResultOneofCase.Success:
                            ConnectionString = response.Success.ConnectionString;
                            Logger.Status("Reporter registered");
                            Logger.Debug("Connection string received");
                            Connected = true;
                            break;
                    }

                }
                catch (RpcException ex)
                {
                    Logger.Debug(string.Format("Register reporter error: Code - {0}, Detail - {1}", ex.Status.StatusCode, ex.Status.Detail));
                    Connected = false;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    Connected = false;
                }
                
                if(!Connected)
                {
                    Logger.Status("Unable to connect to register the reporter, see messages above");
                    Logger.Status(string.Format("Try to register after {0} seconds", RECONNECT_DATABASE_INTERVAL / 1000));

                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }
        }

        private async Task ErrorHandler(ErrorType Error, string EntryPoint)
        {
            // Only NotRegistered takes action: it re-registers, which blocks until success, and
            // then resubscribes. Other values are only logged or ignored.
            switch (Error)
            {
                case ErrorType.NotImplemented:
                    Logger.Error("Server method not implemented. Entry point: " + EntryPoint);
                    break;

                case ErrorType.InvalidLicense:
                    Logger.Error("Invalid Tariscope license. Entry point: " + EntryPoint);
                    break;

                case ErrorType.NotRegistered:
                    Logger.Error("Reporter not registered. Entry point: " + EntryPoint + ". Try to register again");
                    await RegisterOnServer();
                    SubscribeToEvents();
                    break;
            }
        }

        private async Task GetUnprocessed()
        {
            var response = await ReporterClient.GetUnprocessedAsync(new Empty());

            foreach (var reportId in response.Reports)
            {
                // Each listed report id goes to the pool with no limit check.
                ThreadPool.QueueUserWorkItem(new WaitCallback(ReporterThreadMethod), reportId);

                lock (threadLocker)
                {
                    ActiveThreadsCount++;
                }
            }
        }

        private void ConnectDatabase()
        {
            try
            {
                // Opening and disposing a connection is the reachability test; any exception
                // counts as unavailable.
                using (MSSQL.GetConnection(ConnectionString))
                {
                }
                
                // Logs only on the transition to available.
                if (!IsDatabaseAvailable)
                {
                    Logger.Status("Database connection successful");
                    IsDatabaseAvailable = true;
                }
            }
            catch
            {
                if (IsDatabaseAvailable)
                {
                    Logger.Error(string.Format("Database connection fail, try reconnect every {0} seconds", RECONNECT_DATABASE_INTERVAL / 1000));
                    IsDatabaseAvailable = false;
                }
            }
        }

        private async void PingTimerElapsed(object state)
        {
            // Stops the timer while this tick runs, so a slow ping or re-registration does not
            // overlap with the next tick.
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);

            try
            {
                var response = await HubClient.PingAsync(new Server.Hub.PingRequest
                {
                    InstanceName = "TariscopeReporter",
                });

                // A Success response needs no action.
                switch (response.ResultCase)
                {
                    case Server.Hub.PingResponse.ResultOneofCase.None:
                        Logger.Error("Failed to ping main server due to error: internal error");
                        break;

                    case Server.Hub.PingResponse.ResultOneofCase.Error:
                        await ErrorHandler(response.Error, "ping");
                        break;
                }
            }
            catch (RpcException ex)
            {
                Logger.Debug(string.Format("Failed to ping main server: Code - {0}, Detail - {1}", ex.Status.StatusCode, ex.Status.Detail));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            // Runs whether or not the ping succeeded.
            ConnectDatabase();

            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        private async void BufferCheckTimerElapsed(object state)
        {
            // Uses the same lock as BufferCheckMethod's timer extension, so the loop sees either a
            // live timer or null.
            lock (bufferCheckTaskLocker)
            {
                BufferCheckTimer.Change(Timeout.Infinite, Timeout.Infinite);
                BufferCheckTimer.Dispose();
                BufferCheckTimer = null;
            }
            
            // Stops BufferCheckMethod's loop.
            tokenSource.Cancel();
            
            await checkBufferTask;
            checkBufferTask?.Dispose();
            // With the task cleared, the next overflow in TryStartNewThread starts a new drain
            // loop and timer.
            checkBufferTask = null;
        }

        /// <summary>
        /// Only GenerateReport is handled; its DetailJson is passed on as the report id for
        /// ProcessReport.
        /// </summary>
        private void SubscriberOnEvent(object sender, PostEnvetArgsHandler e)
        {
            Server.Streamer.Event Event = e.Event;

            switch (Event.Type)
            {
                case EventType.GenerateReport:

                    TryStartNewThread(Event.DetailJson);

                    break;
            }
        }

        private void TryStartNewThread(string reportDetails)
        {
            // With MaxThreadsCount 4 and 4 reports active, the request is buffered instead.
            if (ActiveThreadsCount < MaxThreadsCount)
            {
                ThreadPool.QueueUserWorkItem(new WaitCallback(ReporterThreadMethod), reportDetails);

                lock (threadLocker)
                {
                    ActiveThreadsCount++;
                }
            }
            else
            {
                // Starts a drain loop only if none exists, which keeps one loop per overflow
                // period.
                reportsBuffer.Push(reportDetails);
                if (checkBufferTask == null)
                    InitReportBufferCheck();
            }
        }

        private void ReporterThreadMethod(object state)
        {
            // Lowers the priority of the pool thread running the report.
            Thread.CurrentThread.Priority = ThreadPriority.Lowest;
            try
            {
                ProcessReport(state);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                // The Failed update is best effort; a second failure is only logged, so the
                // finally block still frees the slot.
                try
                {
                    ReporterClient.UpdateState(new UpdateStateRequest
                    {
                        Id = (string)state,
                        State = ReportStateType.Failed
                    });
                }
                catch (Exception updateEx)
                {
                    Logger.Exception(updateEx);
                }
            }
            finally
            {
                // The slot is released on every path, which lets the drain loop start buffered
                // requests.
                lock (threadLocker)
                {
                    ActiveThreadsCount--;
                }
            }
        }

        private void BufferCheckMethod()
        {
            // Runs until BufferCheckTimerElapsed cancels the token.
            while (!reportBufferToken.IsCancellationRequested)
            {
                if (!reportsBuffer.IsEmpty)
                {
                    // Each time work is found, the shutdown timer is pushed back a full minute.
                    lock (bufferCheckTaskLocker)
                        BufferCheckTimer?.Change(BUFFER_CHECK_INTERVAL, Timeout.Infinite);

                    // Only the items present now are tried. A request that still finds no free
                    // slot is pushed back by TryStartNewThread, so with 3 buffered and 1 free
                    // slot, one starts and two return to the stack.
                    int count = reportsBuffer.Count;
                    string reportDetails;
                    for (int i = 0; i < count; i++)
                    {
                        if (reportsBuffer.TryPop(out reportDetails))
                        {
                            TryStartNewThread(reportDetails);
                        }
                    }
                }
            }
        }

    }
}
