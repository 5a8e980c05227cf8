/*
 * Runs as a hosted background service that registers with a main server over gRPC, keeps checking
 * that server and the database, and periodically predicts each subscriber's payment to flag those
 * whose real charge strays too far from the prediction. StartAsync builds the channel and hub
 * client, waits in a retry loop until registration returns a database connection string, probes
 * the database, loads the prediction profile and arms two one-shot timers. The ping timer pings
 * the server and probes the database, then rearms itself 20 seconds after each round finishes. The
 * work timer checks every 30 minutes whether the profile's action day has come; if so it runs one
 * of three prediction paths chosen by the grouping setting. Each path trains payment models, saves
 * predicted payments and abnormal subscribers through the PredictionPayments controller, and
 * returns a count and text body that may be mailed through the hub before the action day moves a
 * month ahead and the profile is saved.
 */
using Grpc.Core;
using Grpc.Net.Client;
using Microsoft.Data.SqlClient;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.AI.Engine;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.AI.Models;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using static QuataRo.Tariscope.WebAdministration.Server.Hub.Hub;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.AI.Services
{
    /// <summary>
    /// Two timer callbacks run on thread-pool threads and share this instance's fields:
    /// registration fills ConnectionString, InitPrediction copies it into Settings, and both
    /// callbacks use HubClient.
    /// </summary>
    public class ForecastingService : IHostedService, IDisposable
    {
        /// <summary>
        /// 20000 ms. It is both the wait between registration attempts and the delay before the
        /// next ping; log messages divide it by 1000 to print 20 seconds.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20 * 1000;
        
        private GrpcChannel Channel;        
        private Timer PingTimer;
        /// <summary>
        /// Set only when registration succeeds. InitPrediction copies it into Settings once, so a
        /// later re-registration from ErrorHandler updates this property but not
        /// Settings.DatabaseConnectionString.
        /// </summary>
        private string ConnectionString { get; set; }
        private HubClient HubClient { get; set; }

        /// <summary>
        /// Starts false, so the first successful probe logs a success message. After that,
        /// ConnectDatabase logs only when the state flips, and a failed probe while already false
        /// logs nothing.
        /// </summary>
        private bool IsDatabaseAvailable;
        
        /// <summary>
        /// Work timer, created in InitPrediction and rearmed by TimerElapsed itself.
        /// </summary>
        private Timer Timer;

        /// <summary>
        /// Profile loaded from the prediction config path. TimerElapsed changes its ActionDay and
        /// writes the whole profile back to the same path.
        /// </summary>
        private PredictionProfile Settings;
        
        public async Task StartAsync(CancellationToken cancellationToken)
        {            
            // The single-argument Timer constructor creates a disarmed timer, so no ping can fire
            // before registration has set up HubClient.
            PingTimer = new Timer(PingTimerElapsed);

            InitClients();
                        
            // This await does not return until registration succeeds, so host startup waits here.
            // ConnectDatabase and InitPrediction both depend on the connection string it stores.
            await RegisterOnServer();
            
            ConnectDatabase();
            
            InitPrediction();

            // First ping 20 seconds after startup. The period is infinite, so each later ping is
            // scheduled by PingTimerElapsed.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        public async Task StopAsync(CancellationToken cancellationToken)
        {
            // Shuts the gRPC channel down first; pings that run after this point fail and go
            // through the RpcException handler.
            await Channel.ShutdownAsync();
            
            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
        }

        public void Dispose()
        {
            Channel?.Dispose();            
            PingTimer?.Dispose();
        }

        private void InitClients()
        {
            // Plain HttpClientHandler with default settings, pointed at Program.MainUrl.
            Channel = GrpcChannel.ForAddress(Program.MainUrl, new GrpcChannelOptions
            {
                HttpHandler = new System.Net.Http.HttpClientHandler()
            });

            HubClient = new HubClient(Channel);
        }

        private async Task RegisterOnServer()
        {
            // Only the Success branch sets this to true. Every other outcome, including thrown
            // exceptions, keeps the loop running.
            bool Connected = false;

            while (!Connected)
            {
                try
                {
                    // The instance name sent here is the same one the ping request sends, which is
                    // how the server matches pings to this registration.
                    var reply = await HubClient.RegisterAsync(new RegisterRequest { TariscopeService = new TariscopeService { InstanceName = "TariscopPrediction", ServiceType = ServiceType.PredictionServiceType } });

                    switch (reply.ResultCase)
                    {
                        case RegisterResponse.ResultOneofCase.None:
                            // A reply with no result set counts as a failed attempt.
                            Logger.Error($"Failed to register the prediction due to error: internal error");
                            Connected = false;
                            break;
                        case RegisterResponse.ResultOneofCase.Error:
                            await ErrorHandler(reply.Error, "register");
                            Connected = false;
                            break;
                        case RegisterResponse.ResultOneofCase.Success:
                            // The server supplies the database connection string; InitPrediction
                            // later overrides the one in the profile file with it.
                            ConnectionString = reply.Success.ConnectionString;                            

                            Logger.Status("Prediction registered");
                            Logger.Debug("Connection string received");                            

                            Connected = true;

                            break;
                    }
                }
                catch (RpcException rpce)
                {
                    // Transport or status failures are logged only at debug level; the status
                    // lines below still report each failed attempt.
                    Logger.Debug($"Register fraud error: Code - {rpce.Status.StatusCode}, Detail - {rpce.Status.Detail}");
                    Connected = false;
                }
                catch (Exception ex)
                {                    
                    Logger.Exception(ex);
                    Connected = false;
                }

                // No cancellation token is checked, so the loop keeps retrying every 20 seconds
                // until it succeeds.
                if (!Connected)
                {
                    Logger.Status("Unable to connect to register the prediction, see messages above");
                    Logger.Status($"Try to register after {RECONNECT_DATABASE_INTERVAL / 1000} seconds");

                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }
        }

        /// <summary>
        /// NotRegistered re-runs the full blocking registration loop, and that can happen
        /// from inside a ping. Other error values are only logged, or ignored when unlisted.
        /// </summary>
        private async Task ErrorHandler(ErrorType Error, string EntryPoint)
        {
            switch (Error)
            {
                case ErrorType.NotImplemented:
                    Logger.Error($"Server method not implemented. Entry point: {EntryPoint}");
                    break;
                case ErrorType.InvalidLicense:
                    Logger.Error($"Invalid Tariscope license. Entry point: {EntryPoint}");
                    break;
                case ErrorType.NotRegistered:
                    Logger.Error($"Prediction not registered. Entry point: {EntryPoint}. Try to register again");
                    await RegisterOnServer();
                    break;                
            }
        }

        /// <summary>
        /// Must run after registration, because it writes the received connection string into the
        /// freshly loaded profile; the next Save persists that value to the config file.
        /// </summary>
        private void InitPrediction()
        {
            Settings = ConfigurationLoader.Load<PredictionProfile>(TariscopeSettings.Configurations.PredictionConfigPath);
            Settings.DatabaseConnectionString = ConnectionString;

            // The profile holds the log level as a number, which is cast to LogLevels.
            Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.ForecastingLogFile, (LogLevels)Settings.LogLevel);

            Timer = new Timer(TimerElapsed);

            // A 1 ms due time makes the first action-day check run almost at once after startup.
            Timer.Change(1, Timeout.Infinite);
        }

        /// <summary>
        /// Probes reachability by getting a connection and disposing it at once. Any exception, of
        /// any type, counts as the database being unavailable.
        /// </summary>
        private void ConnectDatabase()
        {
            try
            {
                using (MSSQL.GetConnection(ConnectionString))
                { }

                // Logs only on a change from unavailable to available, so repeated successful
                // probes every 20 seconds stay silent.
                if (!IsDatabaseAvailable)
                {
                    Logger.Status("Database connection successful");                    
                    IsDatabaseAvailable = true;
                }
            }
            catch
            {
                // Logs only on a change from available to unavailable, which avoids an error line
                // on every failed probe.
                if (IsDatabaseAvailable)
                {
                    Logger.Error($"Database connection fail, try reconnect every {RECONNECT_DATABASE_INTERVAL / 1000} seconds");
                    IsDatabaseAvailable = false;
                }
            }
        }

        private async void PingTimerElapsed(object state)
        {
            // Disarms the timer first, so the next ping is scheduled only after this round ends,
            // including any re-registration and the database probe.
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);
            
            try
            {
                var reply = await HubClient.PingAsync(new PingRequest { InstanceName = "TariscopPrediction" });

                // A Success reply needs no action. None is logged, and Error is passed to
                // ErrorHandler with "ping" as the entry point.
                switch (reply.ResultCase)
                {
                    case PingResponse.ResultOneofCase.None:
                        Logger.Error($"Failed to ping main server due to error: internal error");
                        break;
                    case PingResponse.ResultOneofCase.Error:
                        await ErrorHandler(reply.Error, "ping");
                        break;
                    case PingResponse.ResultOneofCase.Success:
                        break;
                }
            }
            catch(RpcException rpce)
            {                               
                Logger.Debug($"Failed to ping main server: Code - {rpce.Status.StatusCode}, Detail - {rpce.Status.Detail}");
            }
            catch(Exception ex)
            {
                Logger.Exception(ex);
            }

            // The database probe runs after every ping, whatever the ping's outcome.
            ConnectDatabase();

            // Rearms for one more shot, 20 seconds from now.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Timer callback that reschedules itself every 30 minutes. It stops the timer first so
        /// that a slow run cannot overlap the next tick. An exception from SendEmailAsync or Save
        /// is logged, and the timer is still rearmed.
        /// </summary>
        private async void TimerElapsed(object state)
        {
            Timer.Change(Timeout.Infinite, Timeout.Infinite);

            // While ActionDay is still in the future, the run skips straight to logging and
            // rescheduling.
            if (Settings.ActionDay <= DateTime.Now)
            {
                // These defaults stand if Grouping matches none of the cases. In that case Count
                // stays 0, Body stays empty and IsOk stays true, so the email and date update
                // still happen.
                int Count = 0;
                string Body = "";
                bool IsOk = true;
                
                // Auto tries several groupings and picks one. Custom uses the groups and
                // clustering model stored in the database. Nothing predicts all subscribers as one
                // set.
                switch (Settings.Grouping)
                {
                    case GroupingType.Auto:
                        try
                        {
                            var result = PredicitonAutoGrouping();
                            Body = result.Body;
                            Count = result.Count;
                        }
                        catch(Exception ex)
                        {
                            IsOk = false;
                            Logger.Status("Prediction (with auto groups) error.");
                            Logger.Exception(ex);
                        }
                        break;
                    case GroupingType.Custom:
                        try
                        {
                            var result = PredicitonWithGrouping();
                            Body = result.Body;
                            Count = result.Count;
                        }
                        catch (Exception ex)
                        {
                            IsOk = false;
                            Logger.Status("Prediction (with custom groups) error.");
                            Logger.Exception(ex);
                        }                        
                        break;
                    case GroupingType.Nothing:
                        try
                        {
                            var result = PredicitonWithoutGrouping();
                            Body = result.Body;
                            Count = result.Count;
                        }
                        catch (Exception ex)
                        {
                            IsOk = false;
                            Logger.Status("Prediction (without groups) error.");
                            Logger.Exception(ex);
                        }
                        break;
                }

                // After a failed prediction, ActionDay is left unchanged, so the next tick 30
                // minutes later tries again.
                if (IsOk)
                {
                    try
                    {
                    // && binds tighter than ||, so mail is sent when SendEmail is on and either
                    // OnlyIfExists is off or Count is above zero. For example, SendEmail true,
                    // OnlyIfExists true and Count 0 sends nothing.
                    if(Settings.SendEmail && Settings.SendEmailOnlyIfExists && Count > 0 || Settings.SendEmail && !Settings.SendEmailOnlyIfExists)
                    {
                        Logger.Status("Send an email with information about abnormal subscribers.");
                        // If this call throws, the catch below skips the lines that advance
                        // ActionDay, so the whole prediction reruns on the next tick.
                        await HubClient.SendEmailAsync(new SendEmailReuest
                        {                            
                            Address = Settings.EmailAdresses,
                            Subject = Settings.EmailSubject,
                            Body = Settings.EmailBody.Replace("{body}", (Count == 0) ? "No abnormal abonents" : Body),
                            IncludeDefault = false
                        });
                    }

                    // The next run is one month after this run's time, not after the previous
                    // action day.
                    Settings.ActionDay = DateTime.Now.AddMonths(1);
                    ConfigurationLoader.Save(TariscopeSettings.Configurations.PredictionConfigPath, Settings);

                    Logger.Status("Configuration updated.");
                    }
                    catch (Exception ex)
                    {
                        Logger.Exception(ex);
                    }
                }
            }
            
            Logger.Status($"Next run at {Settings.ActionDay}");
            // 30 * 60 * 1000 = 1,800,000 ms, that is, 30 minutes until the next action-day check.
            Timer.Change(30 * 60 * 1000, Timeout.Infinite);
        }

        /// <summary>
        /// Predicts each listed subscriber for the target month, saves a predicted payment for each
        /// one, and records those whose deviation exceeds InaccuracyTreshold. It returns how many
        /// were recorded in this call only. GroupId stays null unless the caller passes one.
        /// </summary>
        private int Prediction(List<int> abonents, PredictionPayments controller, RecommendedPaymentEngine recommendedPaymentEngine, int? GroupId = null)
        {
            int Counter = 0;
            // Current targets this month; any other setting targets the previous month.
            var Month = (Settings.Month == TargetMonth.Current) ? DateTime.Now : DateTime.Now.AddMonths(-1);

            foreach (var i in abonents)
            {
                var result = recommendedPaymentEngine.MakePrediction(i, Month);

                Logger.Debug($"Abonent: {i}");
                Logger.Debug($"Predicted: {result.GetPredictedPayment}");
                Logger.Debug($"Real: {result.RealCharge}");
                Logger.Debug($"Excluded: {result.ExcludedCharge}");

                // A PaymentTreshold of zero or less turns off the small-payment filter.
                if (Settings.PaymentTreshold > 0)
                {
                    // If either the predicted or the real charge is below the threshold, a zero
                    // payment is saved and the subscriber is never flagged. For example, with a
                    // threshold of 100, predicted 80 and real 500 gives a saved 0.
                    if (result.PredictedCahrge < Settings.PaymentTreshold || result.GetRealPayment < Settings.PaymentTreshold)
                    {
                        Logger.Debug(new string('-', 10));

                        controller.SavePredictionPayment(Month, i, 0);
                        
                        continue;
                    }
                }

                // The logged value carries a percent sign, so InaccuracyTreshold below is compared
                // on that same scale.
                var Deviation = QuataRo.Tariscope.WebAdministration.Share.Deviation.Calculate(result.GetPredictedPayment, result.GetRealPayment);
                Logger.Debug($"Deviation: {Deviation}%");

                Logger.Debug(new string('-', 10));

                // The comparison is strict, so a deviation exactly equal to the threshold is not
                // abnormal.
                if (Deviation > Settings.InaccuracyTreshold)
                {
                    var abnormalAbonent = new AbnormalAbonent
                    {
                        AbonentId = i,
                        Deviation = Convert.ToDecimal(Deviation),
                        PredictedPayment = Convert.ToDecimal(result.GetPredictedPayment),
                        RealPayment = Convert.ToDecimal(result.GetRealPayment),
                        GroupId = GroupId
                    };

                    Counter++;
                    controller.AddAbnormal(abnormalAbonent);
                }

                // The saved figure adds the excluded charge back onto the prediction: predicted
                // 120 plus excluded 30 saves 150.
                controller.SavePredictionPayment(Month, i, result.PredictedCahrge + result.ExcludedCharge);
            }

            return Counter;
        }

        /// <summary>
        /// Trains one payment model over all subscribers using the default engine folder, then runs
        /// Prediction for every subscriber returned by GetAbonentsIDs.
        /// </summary>
        private PredictionResponse PredicitonWithoutGrouping()
        {
            RecommendedPaymentEngine engine = new RecommendedPaymentEngine(Settings.DatabaseConnectionString, "");

            // The training window runs from PrevPeriodMonths + 1 months ago up to one month ago,
            // or two months ago when the target is the previous month. For example, with
            // PrevPeriodMonths = 6 and Current, it spans now-7 to now-1 months.
            var dateFrom = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths - 1);
            var dateTo = DateTime.Now.AddMonths((Settings.Month == TargetMonth.Current) ? -1 : -2);

            Logger.Status($"Data loading from {dateFrom} to {dateTo}");
            
            engine.LoadData(DataType.Train, dateFrom, dateTo);

            // If loading wrote no training file, the result is 0 with an empty body. The stored
            // abnormal list is not cleared in that case.
            if (File.Exists(engine.TrainData))
            {
                Logger.Status($"Data preparation");

                engine.TrainModel();

                using (SqlConnection connection = MSSQL.GetConnection(Settings.DatabaseConnectionString))
                {
                    PredictionPayments controller = PredictionPayments.Instance(connection);
                    // Clearing first makes the returned body list only the subscribers flagged in
                    // this run.
                    controller.ClearAbnormals();

                    Logger.Status($"Payment prediction");
                    var Counter = Prediction(controller.GetAbonentsIDs(DateTime.Now), controller, engine);

                    // The body joins the string form of each stored abnormal entry, one per line.
                    return new PredictionResponse(Counter, string.Join("\n", controller.GetAbnormalAbonents()));
                }
            }
            else
            {
                return new PredictionResponse(0, "");
            }
        }

        /// <summary>
        /// Uses the stored clustering model and the groups saved in the database. It reassigns each
        /// subscriber to a group, then trains and predicts one payment model per cluster.
        /// </summary>
        private PredictionResponse PredicitonWithGrouping()
        {
            RecommendedPaymentEngine recommendedPaymentEngine = new RecommendedPaymentEngine(Settings.DatabaseConnectionString, "");
            SegmentationEngine segmentationEngine = new SegmentationEngine(Settings.DatabaseConnectionString, "", true);

            using (SqlConnection connection = MSSQL.GetConnection(Settings.DatabaseConnectionString))
            {
                PredictionPayments controller = PredictionPayments.Instance(connection);
                SmartGroups smartGroupsController = SmartGroups.Instance(connection);

                // Abnormals and group memberships are cleared before the model check below, so an
                // early return still leaves both empty.
                controller.ClearAbnormals();
                smartGroupsController.ClearGroupedAbonents();

                var Groups = smartGroupsController.Load();
                // A value of -1 means no stored clustering model.
                var Model = controller.GetClusters();

                if (Model == -1 || Groups.Count == 0)
                {
                    Logger.Error($"No groups detected");
                    return new PredictionResponse(0, "");
                }

                segmentationEngine.LoadModel(Model);

                // The prediction window is one hour long, starting now or one month earlier,
                // depending on the target month.
                segmentationEngine.LoadData(DataType.Predict, 
                    (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddMonths(-1) : DateTime.Now, 
                    (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddHours(1.0).AddMonths(-1) : DateTime.Now.AddHours(1.0));

                var clusters = segmentationEngine.ClusterizeTheAbonents(Model);                                
                var groups = clusters.GroupBy(i => i.SelectedClusterId);

                var DateFrom = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths - 1);
                var DateTo = DateTime.Now.AddMonths((Settings.Month == TargetMonth.Current) ? -1 : -2);

                int Counter = 0;

                Logger.Status($"Regroup subscribers");

                foreach(var abonent in clusters)
                {
                    // A subscriber whose cluster id matches no stored GroupIndex is left out of
                    // every group, but is still predicted below, with a null GroupId.
                    var current = Groups.FirstOrDefault(x => x.GroupIndex == abonent.SelectedClusterId);

                    if(current != null)
                    {
                        smartGroupsController.AddAbonentToGroup(current.ID, Convert.ToInt32(abonent.AbonentID));
                    }                    
                }                

                // Clusters run in ascending id order. Each gets its own model trained only on its
                // members for the shared training window, and that model replaces the previous
                // cluster's.
                foreach (var item in groups.OrderBy(i => i.Key))
                {
                    var currentAbonents = item.Select(j => Convert.ToInt32(j.AbonentID)).ToList();
                    var currentDataFile = Groups.FirstOrDefault(x => x.GroupIndex == item.Key);
                    
                    Logger.Status($"Data loading for group #{item.Key} from {DateFrom} to {DateTo}");

                    recommendedPaymentEngine.LoadData(currentAbonents, DataType.Train, DateFrom, DateTo);

                    // When a cluster has no training file, its members get no saved prediction and
                    // cannot be flagged.
                    if (File.Exists(recommendedPaymentEngine.TrainData))
                    {
                        Logger.Status($"Data preparation for group #{item.Key}");
                        recommendedPaymentEngine.TrainModel();

                        Logger.Status($"Payment prediction for group #{item.Key}");
                        Counter += Prediction(currentAbonents, controller, recommendedPaymentEngine, currentDataFile?.ID);
                    }
                }

                return new PredictionResponse(Counter, string.Join("\n", controller.GetAbnormalAbonents()));
            }
        }

        /// <summary>
        /// Auto-grouping counterpart. It trains a fresh segmentation model with GroupNumber
        /// clusters in Folder instead of loading the stored one, updates no group memberships, and
        /// passes no GroupId to Prediction.
        /// </summary>
        private PredictionResponse PredicitonWithGrouping(int GroupNumber, string Folder)
        {
            if (!Directory.Exists(Folder))
            {
                Directory.CreateDirectory(Folder);
            }

            RecommendedPaymentEngine recommendedPaymentEngine = new RecommendedPaymentEngine(Settings.DatabaseConnectionString, Folder);
            SegmentationEngine segmentationEngine = new SegmentationEngine(Settings.DatabaseConnectionString, Folder, true);

            using (SqlConnection connection = MSSQL.GetConnection(Settings.DatabaseConnectionString))
            {
                PredictionPayments controller = PredictionPayments.Instance(connection);
                controller.ClearAbnormals();

                var DateFrom = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths - 1);
                var DateTo = DateTime.Now.AddMonths((Settings.Month == TargetMonth.Current) ? -1 : -2);

                var Counter = 0;

                // The clustering model is trained on the same window as the payment models, then
                // applied to a one-hour window in the target month.
                segmentationEngine.LoadData(DataType.Train, DateFrom, DateTo);
                segmentationEngine.TrainModel(GroupNumber);

                segmentationEngine.LoadData(DataType.Predict, 
                    (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddMonths(-1) : DateTime.Now, 
                    (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddHours(1.0).AddMonths(-1) : DateTime.Now.AddHours(1.0));

                var clusters = segmentationEngine.ClusterizeTheAbonents(GroupNumber);    
                
                var groups = clusters.GroupBy(i => i.SelectedClusterId);
                
                foreach (var item in groups.OrderBy(i => i.Key))
                {
                    var currentAbonents = item.Select(j => Convert.ToInt32(j.AbonentID)).ToList();
                    
                    Logger.Status($"Data loading for group #{item.Key} from {DateFrom} to {DateTo}");
                    
                    recommendedPaymentEngine.LoadData(currentAbonents, DataType.Train, DateFrom, DateTo);

                    if (File.Exists(recommendedPaymentEngine.TrainData))
                    {
                        Logger.Status($"Data preparation for group #{item.Key}");
                        recommendedPaymentEngine.TrainModel();

                        Logger.Status($"Payment prediction for group #{item.Key}");
                        Counter += Prediction(currentAbonents, controller, recommendedPaymentEngine);
                    }
                }

                return new PredictionResponse(Counter, string.Join("\n", controller.GetAbnormalAbonents()));
            }
        }

        /// <summary>
        /// Scores "no grouping" and each cluster count from 2 to MaxAutoGroups + 1 without saving
        /// anything, then reruns the winning option for real.
        /// </summary>
        private PredictionResponse PredicitonAutoGrouping()
        {            
            Logger.Status("Start the detection the best abonents grouping");

            // The random folder name keeps runs apart, and {0} is filled with the cluster count.
            // Each candidate therefore gets its own subfolder, such as .../random/3.
            var tempFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "{0}");

            // Key 0 stands for the ungrouped case.
            var AutoGroupingResult = new Dictionary<int, AutoGroupingResponse>()
            {
                { 0, GetMaxDeviationForNonGrouping(string.Format(tempFolder, 0)) }
            };
            
            // With MaxAutoGroups = 3, the keys are 2, 3 and 4. A value of 0 or less leaves only
            // key 0, so the ungrouped path wins.
            for (var i = 2; i < Settings.MaxAutoGroups + 2; i++)
            {
                AutoGroupingResult.Add(i, GetMaxDeviationForGrouping(i, string.Format(tempFolder, i)));
            }

            // Fewest abnormals wins, and a tie goes to the smallest maximum deviation. For
            // example, {0:(5, 80), 2:(3, 60), 3:(3, 40)} has a minimum of 3, a tie between 2 and
            // 3, and picks 3.
            var MinAbnormal = AutoGroupingResult.Min(x => x.Value.AbnormalsCount);
            KeyValuePair<int, AutoGroupingResponse> build;
            
            if (AutoGroupingResult.Count(x => x.Value.AbnormalsCount == MinAbnormal) > 1)
            {                
                var Groups = AutoGroupingResult.Where(x => x.Value.AbnormalsCount == MinAbnormal);
                build = Groups.FirstOrDefault(x => x.Value.MaxDeviation == Groups.Min(e => e.Value.MaxDeviation));
            }
            else
            {
                build = AutoGroupingResult.FirstOrDefault(x => x.Value.AbnormalsCount == MinAbnormal);
            }

            // The ungrouped winner is not reused from its trial folder: PredicitonWithoutGrouping
            // retrains in the default engine folder.
            if (build.Key == 0)
            {                               
                Logger.Status($"It makes no sense to divide abonents into groups");
                return PredicitonWithoutGrouping();
            }

            Logger.Status($"It is best to divide subscribers into {build.Key} groups");
            
            // The final grouped run trains again in the winning candidate's folder.
            return PredicitonWithGrouping(build.Key, string.Format(tempFolder, build.Key));
        }

        /// <summary>
        /// Evaluation only: it counts subscribers above InaccuracyTreshold and tracks the largest
        /// deviation, without the payment-threshold filter and without writing anything through the
        /// controller.
        /// </summary>
        private AutoGroupingResponse GetMaxDeviationForNonGrouping(string Folder)
        {
            AutoGroupingResponse result = new AutoGroupingResponse();

            if (!Directory.Exists(Folder))
            {
                Directory.CreateDirectory(Folder);
            }

            RecommendedPaymentEngine recommendedPaymentEngine = new RecommendedPaymentEngine(Settings.DatabaseConnectionString, Folder);

            var DateFrom = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths - 1);
            var DateTo = DateTime.Now.AddMonths((Settings.Month == TargetMonth.Current) ? -1 : -2);
            
            // Training runs without checking that a training file was produced, unlike the paths
            // that save predictions.
            recommendedPaymentEngine.LoadData(DataType.Train, DateFrom, DateTo);
            recommendedPaymentEngine.TrainModel();

            using (var connection = MSSQL.GetConnection(Settings.DatabaseConnectionString))
            {
                var controller = PredictionPayments.Instance(connection);
                
                foreach (var i in controller.GetAbonentsIDs(DateTime.Now))
                {                    
                    var predictionResult = recommendedPaymentEngine.MakePrediction(i, (Settings.Month == TargetMonth.Current) ? DateTime.Now : DateTime.Now.AddMonths(-1));
                    var Deviation = QuataRo.Tariscope.WebAdministration.Share.Deviation.Calculate(predictionResult.GetPredictedPayment, predictionResult.GetRealPayment);

                    if (Deviation > Settings.InaccuracyTreshold)
                    {
                        result.AbnormalsCount++;
                    }

                    if (Deviation > result.MaxDeviation)
                    {
                        result.MaxDeviation = Deviation;
                    }
                }                
            }

            return result;
        }

        /// <summary>
        /// Scores a split into GroupNumber clusters the way the ungrouped score works. Abnormal
        /// counts are summed across clusters, and MaxDeviation is the largest value over all
        /// subscribers.
        /// </summary>
        private AutoGroupingResponse GetMaxDeviationForGrouping(int GroupNumber, string Folder)
        {
            var result = new AutoGroupingResponse();

            if (!Directory.Exists(Folder))
            {
                Directory.CreateDirectory(Folder);
            }

            var recommendedPaymentEngine = new RecommendedPaymentEngine(Settings.DatabaseConnectionString, Folder);            
            SegmentationEngine segmentationEngine = new SegmentationEngine(Settings.DatabaseConnectionString, Folder, true);

            var DateFrom = DateTime.Now.AddMonths(-Settings.PrevPeriodMonths - 1);
            var DateTo = DateTime.Now.AddMonths((Settings.Month == TargetMonth.Current) ? -1 : -2);

            segmentationEngine.LoadData(DataType.Train, DateFrom, DateTo);
            segmentationEngine.TrainModel(GroupNumber);

            segmentationEngine.LoadData(DataType.Predict,
                (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddMonths(-1) : DateTime.Now,
                (Settings.Month != TargetMonth.Current) ? DateTime.Now.AddHours(1.0).AddMonths(-1) : DateTime.Now.AddHours(1.0));

            var clusters = segmentationEngine.ClusterizeTheAbonents(GroupNumber);            
            var groups = clusters.GroupBy(i => i.SelectedClusterId);
            
            foreach (var item in groups.OrderBy(i => i.Key))
            {                
                var currentAbonents = item.Select(j => Convert.ToInt32(j.AbonentID)).ToList();

                recommendedPaymentEngine.LoadData(currentAbonents, DataType.Train, DateFrom, DateTo);
                // Each cluster retrains the shared engine, so every subscriber is scored by the
                // model of its own cluster.
                recommendedPaymentEngine.TrainModel();

                foreach (var j in currentAbonents)
                {                    
                    var predictionResult = recommendedPaymentEngine.MakePrediction(j, (Settings.Month == TargetMonth.Current) ? DateTime.Now : DateTime.Now.AddMonths(-1));
                    var Deviation = QuataRo.Tariscope.WebAdministration.Share.Deviation.Calculate(predictionResult.GetPredictedPayment, predictionResult.GetRealPayment);

                    if (Deviation > Settings.InaccuracyTreshold)
                    {
                        result.AbnormalsCount++;
                    }

                    if (Deviation > result.MaxDeviation)
                    {
                        result.MaxDeviation = Deviation;
                    }
                }
            }

            return result;
        }
    }
}
