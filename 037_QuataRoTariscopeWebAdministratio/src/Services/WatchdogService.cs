/*
 * Hosted service that registers with a main server over gRPC, receives a database connection
 * string and then keeps checking that calls are still arriving. Two one-shot timers drive it. The
 * ping timer pings the server and rechecks the database every 20 seconds. The watchdog timer
 * retrains models when the config file changes or the daily retrain is due, builds per-day
 * predictions of silence intervals, compares the time since the last call with the prediction, and
 * records and emails errors. Each timer callback disables its own timer first and rearms it at the
 * end, so runs of one timer don't overlap. StartAsync must register before InitWatchdog, because
 * the received connection string is copied into Settings.
 */
using Grpc.Net.Client;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.AI.Engine;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.AI.Services
{
    public class WatchdogService : IHostedService, IDisposable
    {
        /// <summary>
        /// Milliseconds used both between registration retries and between ping and database
        /// checks; logged as 20 seconds.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20000;
        private string ConnectionString { get; set; }

        private GrpcChannel Channel;

        private Timer PingTimer;
        /// <summary>
        /// Starts false and holds the last known database state, so status and error messages are
        /// logged only on a change.
        /// </summary>
        private bool IsDatabaseAvailable;

        private Server.Hub.Hub.HubClient HubClient { get; set; }

        private Timer Timer;
        private SilenceCycleProfile Settings;
        /// <summary>
        /// Length of one prediction slot in seconds, taken from Settings.DivisionType; it caps
        /// measured silence and spaces prediction timestamps.
        /// </summary>
        private int SecondsDelta;
        /// <summary>
        /// Errors found in the current watchdog run; cleared at the start of each run without
        /// unresolved errors and read by MakeNotifications and BuildMessageBody.
        /// </summary>
        private List<Engine.Models.SilenceErrorNotification> Errors;

        public async Task StartAsync(CancellationToken cancellationToken)
        {
            // Created without a due time, so it does not fire until it is armed after registration
            // and setup.
            PingTimer = new Timer(PingTimerElapsed);

            InitClients();
            // Does not return until registration succeeds, and both ConnectDatabase and
            // InitWatchdog use the connection string it stores.
            await RegisterOnServer();
            ConnectDatabase();
            InitWatchdog();

            // Fires once after 20 seconds; PingTimerElapsed rearms it each time.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
            
        }
        public async Task StopAsync(CancellationToken cancellationToken)
        {
            await Channel.ShutdownAsync();
            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
        }
        public void Dispose()
        {
            Channel?.Dispose();
            PingTimer?.Dispose();
            Timer?.Dispose();
        }

        #region Methods
        //Main server part
        void InitClients()
        {
            Channel = GrpcChannel.ForAddress(Program.MainUrl, new GrpcChannelOptions
            {
                HttpHandler = new HttpClientHandler()
            });
            HubClient = new Server.Hub.Hub.HubClient(Channel);
        }
        async Task RegisterOnServer()
        {
            // Retries every 20 seconds until a Success result arrives; an Error result goes
            // through ErrorHandler, which for NotRegistered re-enters this same loop.
            bool Connected = false;
            while (!Connected)
            {
                try
                {
                    // Uses the same instance name as the ping request.
                    var RegisterResponse = await HubClient.RegisterAsync(new RegisterRequest() { TariscopeService = new TariscopeService { InstanceName = "TariscopeWatchdog", ServiceType = ServiceType.Watchdog } });
                    switch (RegisterResponse.ResultCase)
                    {
                        case RegisterResponse.ResultOneofCase.Error:
                            await ErrorHandler(RegisterResponse.Error, "register");
                            Connected = false;
                            break;
                        case RegisterResponse.ResultOneofCase.Success:
                            ConnectionString = RegisterResponse.Success.ConnectionString;

                            Logger.Status("Watchdog registered");
                            Logger.Debug("Connection string received");

                            Connected = true;
                            break;
                        // A response with no result case set counts as a failure and is retried.
                        default:
                            Logger.Error("Failed to register the watchdog due to error: internal error");
                            Connected = false;
                            break;
                    }
                }
                catch (Grpc.Core.RpcException e)
                {
                    Logger.Debug($"Register watchdog error: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
                    Connected = false;
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                    Connected = false;
                }

                if (!Connected)
                {
                    Logger.Status("Unable to connect to register the watchdog, see messages above");
                    Logger.Status($"Try to register after {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }
        }
        /// <summary>
        /// Only NotRegistered triggers recovery, by re-running the blocking registration
        /// loop; other error values are just logged or ignored.
        /// </summary>
        async Task ErrorHandler(ErrorType Error, string EntryPoint)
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
                    Logger.Error("Watchdog not registered. Entry point: " + EntryPoint + ". Try to register again");
                    await RegisterOnServer();
                    break;
            }
        }
        void InitWatchdog()
        {
            Errors = new List<Engine.Models.SilenceErrorNotification>();
            // The connection string from registration replaces whatever the config file holds, and
            // SecondsDelta is derived from the loaded division type.
            Settings = ConfigurationLoader.Load<SilenceCycleProfile>(TariscopeSettings.Configurations.WatchdogConfigPath);
            Settings.DatabaseConnectionString = ConnectionString;
            SecondsDelta = Settings.DivisionType.ToSeconds();

            // The logger takes the configured log level only from this point on.
            Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.WatchdogLogFile, (LogLevels)Settings.LogLevel);

            Timer = new Timer(TimerElapsed);
            // A 1 ms due time starts the first watchdog run almost at once; later runs are armed
            // by WatchdogAction or by the catch in TimerElapsed.
            Timer.Change(1, Timeout.Infinite);
        }
        void ConnectDatabase()
        {
            try
            {
                // Getting and disposing a connection is the availability probe; any exception
                // marks the database unavailable.
                using var cn = MSSQL.GetConnection(ConnectionString);

                if (!IsDatabaseAvailable)
                {
                    Logger.Status("Database connection successful");
                    IsDatabaseAvailable = true;
                }
            }
            catch
            {
                // A failure is logged only after an earlier success, so a database that is down at
                // startup logs nothing here.
                if (IsDatabaseAvailable)
                {
                    Logger.Error($"Database connection fail, try reconnect every {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    IsDatabaseAvailable = false;
                }
            }
        }
        async void PingTimerElapsed(object state)
        {
            // Disabled first so a slow ping can't overlap the next one; it is rearmed below
            // whatever the outcome.
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);
            try
            {
                var PingResponse = await HubClient.PingAsync(new PingRequest() { InstanceName = "TariscopeWatchdog" });
                switch (PingResponse.ResultCase)
                {
                    case PingResponse.ResultOneofCase.Error:
                        await ErrorHandler(PingResponse.Error, "ping");
                        break;
                    case PingResponse.ResultOneofCase.Success:
                        break;
                    default:
                        Logger.Error("Failed to ping main server due to error: internal error");
                        break;
                }
            }
            catch (Grpc.Core.RpcException e)
            {
                Logger.Debug($"Failed to ping main server: Code - {e.Status.StatusCode}, Detail - {e.Status.Detail}");
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            // The database is rechecked after every ping, including failed ones.
            ConnectDatabase();
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        // Watchdog part
        async void TimerElapsed(object state)
        {
            // Disabled for the length of the run; WatchdogAction rearms it on success, the catch
            // on failure.
            Timer.Change(Timeout.Infinite, Timeout.Infinite);
            try
            {
                using var cn = MSSQL.GetConnection(Settings.DatabaseConnectionString);

                var controller = Engine.DAL.Watchdog.Instance(cn);

                // Retrains when the config file is newer than the stored config date, or the
                // stored last date is over a day old and it is outside work time. Example: a run
                // on day D stores D-1 at 23:59:59, so the daily branch next fires after D ends,
                // outside work time.
                if (controller.GetConfigDate() < System.IO.File.GetLastWriteTime(TariscopeSettings.Configurations.WatchdogConfigPath) ||
                     (controller.GetLastDate() < DateTime.Now.AddDays(-1.0) && !Settings.IsWorkTimeNow()))
                {
                    // The write time is read before loading, so a file changed during the load
                    // still looks newer on the next run.
                    var configDate = System.IO.File.GetLastWriteTime(TariscopeSettings.Configurations.WatchdogConfigPath);
                    var settings = ConfigurationLoader.Load<SilenceCycleProfile>(TariscopeSettings.Configurations.WatchdogConfigPath);
                    settings.DatabaseConnectionString = ConnectionString;
                    Settings = settings;
                    SecondsDelta = Settings.DivisionType.ToSeconds();

                    UpdateModels(controller);
                    controller.SetConfigDate(configDate);
                }
                await WatchdogAction(controller);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                Timer.Change(Settings.ActionIntervalSec * 1000, Timeout.Infinite);
            }
        }
        /// <summary>
        /// Takes the controller's PBX ids and removes those disabled in settings; a disabled id
        /// that is not in the list is ignored.
        /// </summary>
        List<int> GetPBXList(Engine.DAL.Watchdog controller)
        {
            var list = controller.GetPBXList();
            foreach (int id in Settings.GetDisabledPBXs())
            {
                list.Remove(id);
            }
            return list;
        }
        void UpdateModels(Engine.DAL.Watchdog controller)
        {
            // No retraining while unresolved errors exist; the last date stays unchanged, so the
            // retrain is tried again on later runs.
            if (controller.IsExistUnresolvedErrors())
                return;

            Logger.Status("Clear the all predictions");
            controller.CleanAllPredictions();

            //Retrain models
            Logger.Status("Train model:");
            var Engine = new SilenceCycleEngine(Settings, "", true);

            // maxDate holds the earlier bound (now minus PrevPeriodMonths) and minDate the later
            // one (now minus one day), passed to LoadData in that order.
            DateTime maxDate = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths);
            DateTime minDate = DateTime.Now.AddDays(-1);
            if (Settings.IsSeparatePBX)
            {
                var list = GetPBXList(controller);
                // A failure for one PBX is logged and skipped, so the remaining PBXs still train.
                foreach (var pbx in list)
                {
                    try
                    {
                        Logger.Status($"PBX: {pbx}");

                        Logger.Status($"Load data");
                        Engine.LoadData(DataType.Train, maxDate, minDate, pbx);
                        Logger.Status($"Analyze data");
                        Engine.TrainModel();
                        Logger.Status($"Save analization result");
                        Engine.SaveModel(pbx);
                    }
                    catch (Exception e)
                    {
                        Logger.Error($"No data to make model for the PBX: {pbx}");
                        Logger.Exception(e);
                    }
                }
            }
            else
            {
                try
                {
                    Logger.Status($"Load data");
                    // -1 is the id used throughout for the combined, non-separated case.
                    Engine.LoadData(DataType.Train, maxDate, minDate, -1);
                    Logger.Status($"Analyze data");
                    Engine.TrainModel();
                    Logger.Status($"Save analization result");
                    Engine.SaveModel(-1);
                }
                catch (Exception e)
                {
                    Logger.Error($"No data to make model.");
                    Logger.Exception(e);
                }
            }
            // Set even when training failed, because the catches above swallow the exceptions.
            controller.SetLastDate(new DateTime(minDate.Year, minDate.Month, minDate.Day, 23, 59, 59));
        }
        async Task WatchdogAction(Engine.DAL.Watchdog controller)
        {
            int interval;

            // While unresolved errors exist, no deviations are computed; only reminder emails may
            // go out, and the next run waits ActionIntervalSec.
            if (controller.IsExistUnresolvedErrors())
            {
                interval = Settings.ActionIntervalSec;
                Logger.Status("Unresolved errors still exist, fix them");

                if (Settings.EnableNotification)
                {
                    // A reminder is sent on every run only when the notification type for the
                    // current period, work time or not, is EveryAction.
                    if (
                        (Settings.IsWorkTimeNow() && Settings.WorktimeNotification == NotificationType.EveryAction) ||
                        (!Settings.IsWorkTimeNow() && Settings.NonWorktimeNotification == NotificationType.EveryAction)
                       )
                    {
                        Logger.Status("Send an email with information about unresolved errors.");
                        await HubClient.SendEmailAsync(new SendEmailReuest()
                        {
                            Address = Settings.EmailAdresses,
                            Subject = Settings.EmailSubject,
                            Body = "Tariscope has errors receiving calls. Pay attention to this!",
                            IncludeDefault = false
                        });
                    }
                }
            }
            else
            {
                Errors.Clear();
                bool exist = controller.IsExistPredicitons();
                // Outside work time with predictions present, tomorrow's are built (Days 1); with
                // none present, today's are built (Days 0); during work time, only the missing
                // case triggers.
                if (!Settings.IsWorkTimeNow() || !exist)
                {
                    MakePredictions(controller, exist ? 1 : 0);
                }

                if (Settings.IsSeparatePBX)
                {
                    var intervals = new List<int>();
                    var list = GetPBXList(controller);
                    foreach (var pbx in list)
                    {
                        Logger.Status($"Calculate the deviation for the current time for PBX (id: {pbx})");
                        intervals.Add(GenerateDeviation(controller, pbx));
                    }
                    // Each PBX yields its predicted interval and the smallest is kept; an empty
                    // list falls back to ActionIntervalSec.
                    interval = intervals.Count > 0 ? intervals.Min() : Settings.ActionIntervalSec;
                }
                else
                {
                    Logger.Status("Calculate the deviation for the current time");
                    interval = GenerateDeviation(controller);
                }


                // Adaptive mode uses the predicted interval but never less than ActionIntervalSec:
                // with 60 configured, a prediction of 30 gives 60 and 300 gives 300. Otherwise the
                // interval is fixed.
                if (Settings.IsAdaptiveInterval)
                {
                    if (Settings.ActionIntervalSec > interval)
                        interval = Settings.ActionIntervalSec;
                }
                else
                {
                    interval = Settings.ActionIntervalSec;
                }


                controller.MakeNotifications(Errors);

                // Mail goes out only when notifications are enabled and this run found at least
                // one error.
                if (Settings.EnableNotification && Errors.Count > 0)
                {
                    Logger.Status("Send an email with information about unresolved errors.");
                    await HubClient.SendEmailAsync(new SendEmailReuest()
                    {
                        Address = Settings.EmailAdresses,
                        Subject = Settings.EmailSubject,
                        Body = BuildMessageBody(controller),
                        IncludeDefault = false
                    });
                }
            }
            Logger.Status($"Next start after {interval} seconds");
            // Seconds to milliseconds for the one-shot timer.
            Timer.Change(interval * 1000, Timeout.Infinite);
        }
        int GenerateDeviation(Engine.DAL.Watchdog controller, int PBXID = -1)
        {
            // Measured silence is capped at one slot: with SecondsDelta 3600, 5000 seconds counts
            // as 3600.
            var Current = controller.GetTimeSincelLastCall(PBXID);
            if (Current > SecondsDelta)
                Current = SecondsDelta;
            var Predicted = controller.GetPredictedAtThisTime(PBXID);

            // The deviation is zero when the silence is shorter than predicted; otherwise
            // Deviation.Calculate computes it from both values.
            var Deviation = Current < Predicted ? 0 : QuataRo.Tariscope.WebAdministration.Share.Deviation.Calculate(Predicted, Current);

            Logger.Status(PBXID == -1 ? $"Real interval: {Current}, Predicted interval: {Predicted}, Deviation: {Deviation}%" :
                                        $"PBX: {PBXID}, Real interval: {Current}, Predicted interval: {Predicted}, Deviation: {Deviation}%");
            if (IsError(Deviation, Current, Predicted, controller))
            {
                Errors.Add(new Engine.Models.SilenceErrorNotification()
                {
                    PBXID = PBXID,
                    Predicted = Predicted,
                    Deviation = Deviation,
                    Real = Current,
                    Date = DateTime.Now,
                    Max = SecondsDelta
                });
            }
            // Returns the predicted interval truncated to int as a candidate delay for the next
            // run, not the deviation.
            return (int)Predicted;
        }
        void MakePredictions(Engine.DAL.Watchdog controller, int Days)
        {
            // Days 0 targets today and 1 targets tomorrow.
            DateTime current = DateTime.Now.AddDays(Days);

            // Nothing is done if the target date already has predictions; otherwise old
            // predictions are cleaned first.
            if (controller.IsExistPredicitons(current))
                return;

            //Clear the old predictions
            controller.CleanOldPredictions();

            SilenceCycleEngine engine = new SilenceCycleEngine(Settings, "", false);
            // The window runs from 00:00:00 to 23:59:59 of the target day.
            current = new DateTime(current.Year, current.Month, current.Day, 0, 0, 0);
            var end = new DateTime(current.Year, current.Month, current.Day, 23, 59, 59);
            if (Settings.IsSeparatePBX)
            {
                var list = GetPBXList(controller);
                foreach (var pbx in list)
                {
                    Logger.Status($"Make the predictions for the current day for PBX (id: {pbx})");
                    GeneratePrediction(engine, controller, pbx, current, end);
                }
            }
            else
            {
                Logger.Status("Make the predictions for the current day");
                GeneratePrediction(engine, controller, -1, current, end);
            }
        }
        void GeneratePrediction(SilenceCycleEngine engine, Engine.DAL.Watchdog controller, int PBXID, DateTime Begin, DateTime End)
        {
            try
            {
                engine.LoadData(DataType.Predict, Begin, End, PBXID);
                engine.LoadModel(PBXID);
                foreach (var row in engine.GetTestRows())
                {
                    int index = (int)row.MaxSilence;
                    row.MaxSilence = 0;

                    var pred = engine.Predict(row);

                    // Each score is stamped with the current slot start, which then advances by
                    // SecondsDelta, so with 3600 the rows get 00:00, 01:00 and so on, in the order
                    // GetTestRows yields them.
                    controller.AddPrediction((int)pred.Score, Begin, PBXID);
                    Begin = Begin.AddSeconds(SecondsDelta);
                }
            }
            catch (Exception e)
            {
                // Any failure, including a missing model, is logged with this message and skips
                // only this PBX.
                Logger.Error($"No model to generate prediction for PBX: {PBXID}");
                Logger.Exception(e);
            }
        }
        bool IsError(float Deviation, float Current, float Predicted, Engine.DAL.Watchdog controller)
        {
            // When enabled, silence up to 1.5 times CDRReceivingInterval never counts: with 600,
            // anything up to 900 seconds is ignored.
            if (Settings.EnabledCDRReceivingInterval)
            {
                if (Current <= Settings.CDRReceivingInterval * 1.5)
                    return false;
            }

            // Otherwise an error needs a deviation above the threshold, silence at least as long
            // as predicted, and no unresolved errors in the database.
            return Deviation > Settings.InaccuracyTreshold &&
                   Current >= Predicted &&
                   !controller.IsExistUnresolvedErrors();
        }
        string BuildMessageBody(Engine.DAL.Watchdog controller)
        {
            var builder = new StringBuilder();

            foreach (var error in Errors)
            {
                // Only positive ids get a PBX name prefix, so the combined -1 entry has none.
                if (error.PBXID > 0)
                {
                    builder.Append($"PBX: {controller.GetPBXName(error.PBXID)} ({error.PBXID}), ");
                }
                builder.Append($"Predicted interval: {error.Predicted}, Current interval: {error.Real}, Deviation: {error.Deviation}%, Allowed deviation: {Settings.InaccuracyTreshold}%\n");
            }
            // The {body} placeholder in the configured EmailBody is replaced by one line per
            // error.
            return Settings.EmailBody.Replace("{body}", builder.ToString());
        }
        #endregion
    }
}
