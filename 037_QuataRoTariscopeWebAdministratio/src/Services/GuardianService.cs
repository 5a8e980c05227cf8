/*
 * Runs as a hosted background service that registers with a hub over gRPC, keeps pinging it and
 * probing the database, and listens on a TCP port for new call IDs, checking each call against
 * per-subscriber analytic data. StartAsync fixes the order: channel and client first, then
 * registration (which supplies the connection string), then the database probe, then settings, the
 * TCP server and the maintenance timer. A call is analysed at once unless a maintenance rebuild is
 * running; in that case it is pushed onto a stack, which the maintenance timer drains one ID per
 * second. A detected anomaly becomes an in-app notification, a log entry and, optionally, an email
 * sent through the hub. Per-subscriber data can be held in a size-limited memory cache.
 */
using Microsoft.Extensions.Caching.Memory;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Options;
using QuataRo.Fraud.Engine.Managers;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Core;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using static QuataRo.Tariscope.WebAdministration.Server.Hub.Hub;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;


namespace QuataRo.Tariscope.WebAdministration.AI.Services
{
    public class GuardianService : IHostedService, IDisposable
    {
        /// <summary>
        /// Set only by a successful registration. ConnectDatabase and InitSettings read it, so both
        /// must run after RegisterOnServer.
        /// </summary>
        private string ConnectionString { get; set; }
        /// <summary>
        /// Milliseconds, used for three waits: the registration retry delay, the ping period and
        /// the database re-probe. 20000 ms is logged as 20 seconds.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20000;
        /// <summary>
        /// Delay in milliseconds before the maintenance timer fires again after it has handled one
        /// queued call or finished a maintenance run.
        /// </summary>
        private readonly int ImmediatelyScanTimeout = 1000;
        /// <summary>
        /// 600000 ms, or ten minutes. The maintenance timer waits this long when there is nothing
        /// to do or when maintenance failed.
        /// </summary>
        private readonly int MaintainingTimerTimeout = 600000;
        private HubClient HubClient { get; set; }
        private Grpc.Net.Client.GrpcChannel Channel;
        private Timer PingTimer;
        /// <summary>
        /// Used only to log changes between available and unavailable, so repeated successes or
        /// repeated failures are logged once.
        /// </summary>
        private bool IsDatabaseAvailable;
        private FraudProfile Settings;
        private TCPServer Server;
        private AnalyzationDataManager DataManager;
        /// <summary>
        /// True while the rebuild runs on a pool thread. ServerOnCall and MaintenanceTimerElapsed
        /// read it to queue calls instead of analysing them.
        /// </summary>
        private bool IsInMaintenance;
        /// <summary>
        /// Null when CachedAbonents is zero or less. GetData and AddToCache then bypass caching
        /// entirely.
        /// </summary>
        private IMemoryCache Cache;
        /// <summary>
        /// Cancels the TCP server loop started in StartServer. It stays null if settings failed to
        /// load, hence the null-conditional in StopAsync.
        /// </summary>
        private CancellationTokenSource TokenSource;
        /// <summary>
        /// Holds call IDs that arrive during maintenance. It is a stack, so the most recently
        /// queued call is handled first.
        /// </summary>
        private ConcurrentStack<long> IDsInQueue;
        /// <summary>
        /// One-shot timer: each path through its handler, or through Maintenance, re-arms it with
        /// the next due time.
        /// </summary>
        private Timer MaintenanceTimer;

        public async Task StartAsync(CancellationToken cancellationToken)
        {
            // Created without a due time, so it stays idle until it is armed at the end of
            // StartAsync.
            PingTimer = new Timer(PingTimerElapsed);
            InitClients();
            // Does not return until registration succeeds, so service startup waits here, retrying
            // every 20 seconds.
            await RegisterOnServer();
            ConnectDatabase();
            InitFraud();
            // Armed as one-shot because PingTimerElapsed re-arms it itself.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        public async Task StopAsync(CancellationToken cancellationToken)
        {
            await Channel.ShutdownAsync();
            // Ends the TCP server loop through its token before the data manager it uses is
            // disposed.
            TokenSource?.Cancel();
            DataManager?.Dispose();
            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
        }

        public void Dispose()
        {
            Channel?.Dispose();
            PingTimer?.Dispose();
        }

        private void InitClients()
        {
            // Every hub call (register, ping, email) goes through the HubClient built on this
            // single channel.
            Channel = Grpc.Net.Client.GrpcChannel.ForAddress(Program.MainUrl, new Grpc.Net.Client.GrpcChannelOptions
            {
                HttpHandler = new HttpClientHandler()
            });
            HubClient = new HubClient(Channel);
        }

        private async Task RegisterOnServer()
        {
            // Loops until the hub answers with Success. An error result, an RPC failure or any
            // other exception leads to a 20-second wait and another attempt.
            bool Connected = false;
            while (!Connected)
            {
                try
                {
                    RegisterResponse R = await HubClient.RegisterAsync(new RegisterRequest
                    {
                        TariscopeService = new TariscopeService
                        {
                            InstanceName = "TariscopFraud",
                            ServiceType = ServiceType.ServiceAnalClass
                        }
                    });
                    switch (R.ResultCase)
                    {
                        case RegisterResponse.ResultOneofCase.Error:
                            // For NotRegistered the handler runs RegisterOnServer again as a
                            // nested loop. Connected is still set false afterwards, so this loop
                            // also waits and registers again.
                            await ErrorHandler(R.Error, "register");
                            Connected = false;
                            break;
                        case RegisterResponse.ResultOneofCase.Success:
                            // The hub-supplied connection string is what ConnectDatabase probes
                            // and what InitSettings gives to an MSSQL profile.
                            ConnectionString = R.Success.ConnectionString;
                            Logger.Status("Fraud registered");
                            Logger.Debug("Connection string received");
                            Connected = true;
                            break;
                        // Reached when the response carries no result at all.
                        default:
                            Logger.Error("Failed to register the fraud due to error: internal error");
                            Connected = false;
                            break;
                    }
                }
                catch (Grpc.Core.RpcException ex)
                {
                    // RPC failures are logged only at debug level. The status lines below are what
                    // appear at status level.
                    Logger.Debug($"Register fraud error: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
                    Connected = false;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    Connected = false;
                }
                if (!Connected)
                {
                    Logger.Status("Unable to connect to register the fraud, see messages above");
                    Logger.Status($"Try to register after {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }
        }

        /// <summary>
        /// Turns a hub error code into a log message. Other codes are ignored. Only NotRegistered
        /// triggers an action: it re-runs the full registration loop, which returns only after
        /// success.
        /// </summary>
        private async Task ErrorHandler(ErrorType Error, string EntryPoint)
        {
            switch (Error)
            {
                case ErrorType.NotImplemented:
                    Logger.Error("Server method not implemented. Entry point: " + EntryPoint);
                    break;
                case ErrorType.InvalidLicense:
                    Logger.Error("Invalid Tariscope license. Entry point: " + EntryPoint);
                    break;
                case ErrorType.NotRegistered:
                    Logger.Error($"Fraud not registered. Entry point: {EntryPoint}. Try to register again");


                    await RegisterOnServer();
                    break;
            }
        }

        private void InitFraud()
        {
            // Both the stack and the timer must exist before InitSettings, because InitSettings
            // arms this timer.
            IDsInQueue = new ConcurrentStack<long>();
            MaintenanceTimer = new Timer(MaintenanceTimerElapsed);
            // If settings fail to load, no TCP server starts and the maintenance timer is never
            // armed, so only pinging continues.
            if (InitSettings())
            {
                StartServer();
            }
        }

        private void ConnectDatabase()
        {
            try
            {
                // Opens and immediately disposes a connection just to test reachability. Any
                // exception counts as unavailable.
                using (MSSQL.GetConnection(ConnectionString)) { }

                // The flag starts false, so the first successful probe logs success. A failed
                // first probe logs nothing, because the flag is already false.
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
                    Logger.Error($"Database connection fail, try reconnect every {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    IsDatabaseAvailable = false;
                }
            }
        }

        /// <summary>
        /// async void because Timer callbacks return void, and all exceptions are caught inside.
        /// The timer is disarmed first so a slow ping cannot overlap the next tick. It is re-armed
        /// only after the database probe, so 20 seconds pass between the end of one round and the
        /// start of the next.
        /// </summary>
        private async void PingTimerElapsed(object state)
        {
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);
            try
            {
                PingResponse R = await HubClient.PingAsync(new PingRequest
                {
                    InstanceName = "TariscopFraud"
                });
                switch (R.ResultCase)
                {
                    case PingResponse.ResultOneofCase.Error:
                        await ErrorHandler(R.Error, "ping");
                        break;
                    case PingResponse.ResultOneofCase.Success:
                        break;
                    default:
                        Logger.Error("Failed to ping main server due to error: internal error");
                        break;
                }
            }
            catch (Grpc.Core.RpcException ex)
            {
                Logger.Debug($"Failed to ping main server: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            ConnectDatabase();
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Each run does exactly one of three things: handles one queued call, starts maintenance,
        /// or schedules a ten-minute idle re-check. Queued calls take priority over maintenance.
        /// When maintenance starts, this handler does not re-arm the timer, because Maintenance
        /// re-arms it on completion or failure.
        /// </summary>
        private async void MaintenanceTimerElapsed(object state)
        {
            // TryPop can still fail if another thread emptied the stack after Count was read,
            // which falls through to the maintenance check.
            if (!IsInMaintenance && IDsInQueue.Count > 0 && IDsInQueue.TryPop(out long ID))
            {
                // Same dispatch as ServerOnCall: the first line wins when both are enabled. With
                // neither enabled, the popped ID is dropped.
                if (Settings.EnabledFirstLine)
                {
                    await FirstLineCheck(ID);
                }
                else if (Settings.EnabledSecondLine)
                {
                    SecondLineCheck(ID);
                }
                MaintenanceTimer.Change(ImmediatelyScanTimeout, Timeout.Infinite);
            }
            else if (IsNeedMaintenance())
            {
                Maintenance();
            }
            else
            {
                MaintenanceTimer.Change(MaintainingTimerTimeout, Timeout.Infinite);
            }

        }

        /// <summary>
        /// Loads the profile from the configured path. For an MSSQL server, the hub-supplied
        /// connection string replaces the profile's. It also reconfigures logging at the profile's
        /// level, builds the data manager and creates the cache. Any exception returns false
        /// without arming the timer.
        /// </summary>
        private bool InitSettings()
        {
            try
            {
                Settings = ConfigurationLoader.Load<FraudProfile>(TariscopeSettings.Configurations.GuardianConfigPath);

                if (Settings.Server == ServerType.MSSQL)
                {
                    Settings.ConnectionString = ConnectionString;
                }

                Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.GuardianLogFile, (LogLevels)Settings.LogLevel);
                DataManager = new AnalyzationDataManager(Settings);
                // AddToCache gives each entry Size 1, so SizeLimit caps the number of cached
                // subscribers: CachedAbonents = 500 allows 500 lists. Once the limit is reached,
                // MemoryCache does not store new entries.
                if (Settings.CachedAbonents > 0)
                {
                    Cache = new MemoryCache(new MemoryCacheOptions
                    {
                        SizeLimit = Settings.CachedAbonents
                    });
                    Logger.Status($"Cache enabled for {Settings.CachedAbonents} abonents");
                }
                else
                {
                    Logger.Status("Cache disabled");
                }
                // A 1 ms due time runs the first maintenance check almost at once. That check
                // rebuilds analytic data if none exists yet.
                MaintenanceTimer.Change(1, Timeout.Infinite);
                return true;
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to configure the settings");
                Logger.Exception(ex);
                return false;
            }
        }

        /// <summary>
        /// Saves the whole profile back to its file, which is how the NextMaintenance set by
        /// Maintenance persists. Failures are only logged.
        /// </summary>
        private void UpdateSettings()
        {
            Logger.Status("Update the settings.");
            try
            {
                ConfigurationLoader.Save(TariscopeSettings.Configurations.GuardianConfigPath, Settings);
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to update the service settings");
                Logger.Exception(ex);
            }
        }

        private void StartServer()
        {
            // OnCall is subscribed before the listening loop starts, so every event raised by the
            // loop reaches ServerOnCall.
            Server = new TCPServer(Settings.TCPPort);
            Server.OnCall += ServerOnCall;

            TokenSource = new CancellationTokenSource();
            // The token is passed as the work item's state and cast back inside. StopAsync cancels
            // it through TokenSource.
            ThreadPool.QueueUserWorkItem(async (token) => await Server.StartAsync((CancellationToken)token), TokenSource.Token);
            Logger.Status($"The server is listening the {Settings.TCPPort} port");
        }

        /// <summary>
        /// Maintenance is due when NextMaintenance has passed and the current hour lies in
        /// [WorktimeFrom, WorktimeTo). It is also due at any time when no analytic data exists.
        /// Example: with WorktimeFrom 1 and WorktimeTo 5, an overdue run starts at 03:00 but not at
        /// 05:00.
        /// </summary>
        private bool IsNeedMaintenance()
        {
            return (Settings.NextMaintenance < DateTime.Now && DateTime.Now.Hour >= Settings.WorktimeFrom && DateTime.Now.Hour < Settings.WorktimeTo) || !DataManager.IsExistAnalyzationData();
        }

        /// <summary>
        /// Returns immediately; the rebuild runs on a pool thread while new calls are queued.
        /// </summary>
        private void Maintenance()
        {
            ThreadPool.QueueUserWorkItem(o =>
            {
              try
              {
                IsInMaintenance = true;
                Logger.Status("The maintenance process had been starting. The all new arived calls will be added to the queue.");

                Stopwatch sw = new Stopwatch();
                sw.Start();
                // The window covers whole days, from midnight PrevPeriodMonths back to 23:59:59
                // yesterday. Run on the 15th with 3 months, it spans the 15th three months earlier
                // at 00:00:00 to the 14th at 23:59:59.
                DateTime from = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths);
                from = new DateTime(from.Year, from.Month, from.Day, 0, 0, 0);
                DateTime to = DateTime.Now.AddDays(-1);
                to = new DateTime(to.Year, to.Month, to.Day, 23, 59, 59);
                DataManager.CreateAnalyzationData(from, to, Settings.Period, Settings.AdditionalCodes);

                Logger.Status("The maintenance process had completed successfully.");
                // Any period other than Month schedules the next run seven days ahead.
                if (Settings.Period == AnalyzationPeriod.Month)
                {
                    Settings.NextMaintenance = DateTime.Now.AddMonths(1);
                }
                else
                {
                    Settings.NextMaintenance = DateTime.Now.AddDays(7);
                }
                UpdateSettings();
                sw.Stop();
                Logger.Status($"The maintenance ended in {sw.Elapsed}");
                IsInMaintenance = false;
                // After success the timer fires in one second, so calls queued during the rebuild
                // start draining.
                MaintenanceTimer.Change(ImmediatelyScanTimeout, Timeout.Infinite);
              }
              catch (Exception ex)
              {
                Logger.Error("The maintenance process failed");
                Logger.Exception(ex);
                // The flag is cleared on failure too, so arriving calls are analysed directly
                // again; the next attempt waits ten minutes.
                IsInMaintenance = false;
                MaintenanceTimer.Change(MaintainingTimerTimeout, Timeout.Infinite);
              }
            });
        }

        /// <summary>
        /// Handles each call ID raised by the TCP server. Being async void, it can run alongside
        /// other calls and alongside the timer draining the queue.
        /// </summary>
        private async void ServerOnCall(object sender, Events.NewCallEventArgs e)
        {
            Logger.Debug($"New call: {e.ID}");
            if (IsInMaintenance)
            {
                Logger.Status($"The call: {e.ID} added to queue");
                IDsInQueue.Push(e.ID);
            }
            else if (Settings.EnabledFirstLine)
            {
                await FirstLineCheck(e.ID);
            }
            else if (Settings.EnabledSecondLine)
            {
                SecondLineCheck(e.ID);
            }
        }

        /// <summary>
        /// Maps the call to a subscriber, loads the call and that subscriber's analytic list,
        /// normalises the destination and derives its identity. No matching entry raises
        /// CallToNewCountry. Otherwise CurrentCount is incremented: exceeding Count raises
        /// FraudCount, else exceeding MaxDuration raises FraudDuration, else the second line runs
        /// if enabled. Example: with Count 10, the eleventh call makes CurrentCount 11 and raises
        /// FraudCount.
        /// </summary>
        private async Task FirstLineCheck(long ID)
        {
            Logger.Debug($"A new call arrived: {ID}");
            if (DataManager.TryFindUser(ID, out int AbonentID))
            {
                var call = DataManager.GetCall(ID);
                if (call != null)
                {
                    List<AnalyticData> data = GetData(AbonentID);
                    if (data != null)
                    {
                        string FullDestination = NumberFunctions.NormalizeNumber(call.Destination, call.CountryCode, call.AreaCode, call.LongDistancePrefix, call.InternationalCode);
                        int CallIdentity = NumberFunctions.GetIdentity(FullDestination, call.CountryCode, call.AreaCode, Settings.GetAdditionalCodes());
                        var item = data.FirstOrDefault(x => x.DestinationIdentity == CallIdentity);
                        if (item != null)
                        {
                            // Changes the list instance that may also sit in the cache. It is
                            // written back through UpdateDestination and re-cached even when an
                            // alert was raised.
                            item.CurrentCount++;
                            if (item.CurrentCount > item.Count)
                            {
                                await AlertFraud(ID, call, CallIdentity, NotificationType.FraudCount);
                            }
                            else if (call.DurationSeconds > item.MaxDuration)
                            {
                                await AlertFraud(ID, call, CallIdentity, NotificationType.FraudDuration);
                            }
                            else if (Settings.EnabledSecondLine)
                            {
                                SecondLineCheck(call);
                            }
                            DataManager.UpdateDestination(item);
                            AddToCache(AbonentID, data);
                        }
                        else
                        {
                            await AlertFraud(ID, call, CallIdentity, NotificationType.CallToNewCountry);
                        }
                    }
                    else
                    {
                        Logger.Error($"The analyzation data for abonent (id: {AbonentID}) not found in the Database, First Line analization skipped");
                    }
                }
                else
                {
                    Logger.Error($"Call (id: {ID}) not found in the Database");
                }
            }
            else if (Settings.NoAbonentAction == NoAbonentAction.Alert)
            {
                await AlertFraud(ID, NotificationType.CallWithoutAbonent);
            }
        }

        private void SecondLineCheck(long ID)
        {
            var call = DataManager.GetCall(ID);
            if (call != null)
            {
                SecondLineCheck(call);
            }
            else
            {
                Logger.Error($"The call (id: {ID}) not found.");
            }
        }

        private void SecondLineCheck(Call call)
        {
            Logger.Error("The second line analysation is not implemented yet.");
        }

        /// <summary>
        /// DID is the destination identity computed in FirstLineCheck. It is stored in the
        /// notification and shown in the message.
        /// </summary>
        private async Task AlertFraud(long ID, Call call, int DID, NotificationType Type)
        {
            DataManager.GenerateInAppNotification(new NotificationModel
            {
                CallID = ID,
                AbonentID = call.AbonentID,
                DID = DID,
                PBXID = call.PBXID,
                Type = Type,
            });
            string Message = $"Fraud is likely detected: Type - {Type}, Call ID - {ID}, Direction - {DID}";
            Logger.Status(Message);
            await SendFraudEmail(Message);
        }

        /// <summary>
        /// Does nothing unless SendEmail is set. The {body} placeholder in EmailBody is replaced
        /// with the message. Failures are logged and swallowed, so the alert path continues.
        /// </summary>
        private async Task SendFraudEmail(string Message)
        {
            if (Settings.SendEmail)
            {
                Logger.Status("Send an email with information about fraud");
                try
                {
                    await HubClient.SendEmailAsync(new SendEmailReuest
                    {
                        Address = Settings.EmailAdresses,
                        Subject = Settings.EmailSubject,
                        Body = Settings.EmailBody.Replace("{body}", Message),
                        IncludeDefault = false
                    });
                }
                catch (Exception ex)
                {
                    Logger.Error("Unable to send an email with information about fraud");
                    Logger.Exception(ex);
                }
            }
        }

        /// <summary>
        /// Used for calls without a subscriber, so the notification carries only the call ID and
        /// the type.
        /// </summary>
        private async Task AlertFraud(long ID, NotificationType Type)
        {
            DataManager.GenerateInAppNotification(new NotificationModel
            {
                CallID = ID,
                Type = Type,
            });
            string Message = $"Fraud is likely detected: Type - {Type}, Call ID - {ID}";
            Logger.Status(Message);
            await SendFraudEmail(Message);
        }

        private void AlertAnomaly()
        {
            Logger.Error("ANOMALY!!!");
        }

        /// <summary>
        /// Cache-aside lookup under the key abonent_data_{id}. A null result from DataManager is
        /// not cached, so a subscriber without data is queried again on every call.
        /// </summary>
        List<AnalyticData> GetData(int AbonentId)
        {
            if (Cache == null)
            {
                return DataManager.GetData(AbonentId);
            }
            List<AnalyticData> value = Cache.Get<List<AnalyticData>>($"abonent_data_{AbonentId}");
            if (value == null)
            {
                value = DataManager.GetData(AbonentId);
                if (value != null)
                {
                    AddToCache(AbonentId, value);
                }
            }
            return value;
        }

        void AddToCache(int AbonentId, List<AnalyticData> data)
        {
            if (Cache == null)
            {
                return;
            }
            // Each entry expires one hour after it was last set. Setting the same key again
            // replaces the entry and restarts that hour.
            Cache.Set(
                $"abonent_data_{AbonentId}",
                data,
                new MemoryCacheEntryOptions
                {
                    AbsoluteExpiration = DateTimeOffset.Now.AddHours(1),
                    Size = 1
                });
        }
    }
}
