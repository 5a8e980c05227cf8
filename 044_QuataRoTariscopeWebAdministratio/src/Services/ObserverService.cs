/*
 * Runs as a hosted background service that registers with a main server over gRPC, loads its
 * configuration, and then takes raw call records from a data source to parse them into the
 * database. StartAsync sets things up in a fixed order: clients, registration, configuration,
 * event subscription (only when the configuration came from the server), scripts, parser, database
 * check, data source and one-shot timers. Incoming data is always offered to a raw archive. It is
 * parsed directly while the database is reachable and buffered to temporary files while it is not;
 * those files are replayed once the database comes back. Connection changes, new calls and
 * database state are reported to the server, and configured scripts are queued on those events.
 */
using Grpc.Net.Client;
using Microsoft.Data.SqlClient;
using Microsoft.Extensions.Hosting;
using Newtonsoft.Json;
using QuataRo.Shared.DataSources;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Observer.Controllers;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Events;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using HubClient = QuataRo.Tariscope.WebAdministration.Server.Hub.Hub.HubClient;
using ObserversClient = QuataRo.Tariscope.WebAdministration.Server.Observers.Observers.ObserversClient;
using EventsClient = QuataRo.Tariscope.WebAdministration.Server.Streamer.Streamer.StreamerClient;

namespace QuataRo.Tariscope.WebAdministration.Observer.Services
{
    /// <summary>
    /// Every timer is one-shot (period Timeout.Infinite), and each handler re-arms its own timer,
    /// so callbacks of the same timer never overlap.
    /// </summary>
    public class ObserverService : IHostedService, IDisposable
    {
        #region Constants

        /// <summary>
        /// Milliseconds; besides database pings this also spaces registration retries, the
        /// auto-connect check after its first run, and the limiting queue processing.
        /// </summary>
        private const int RECONNECT_DATABASE_INTERVAL = 20 * 1000;
        /// <summary>
        /// Used only by the startup retry loop in ConnectDatasource; later reconnects use
        /// Configuration.DataSourceReconnectInterval instead.
        /// </summary>
        private const int RECONNECT_DATASOURCE_INTERVAL = 5 * 1000;
        /// <summary>
        /// Used only as the first delay of the auto-connect and limiting timers, which then re-arm
        /// with RECONNECT_DATABASE_INTERVAL.
        /// </summary>
        private const int AUTOCONNECT_SUBSCRIBERS_INTERVAL = 60 * 1000;

        #endregion Constants

        #region Services

        private EventsClient EventsClient;
        private Subscriber Subscriber;
        /// <summary>
        /// Holds the token of the running subscription, so that SubscribeToEvents can cancel it
        /// before starting a new one.
        /// </summary>
        private CancellationTokenSource SubscriptionCancel;
        /// <summary>
        /// Set by LoadLocalConfiguration and shared by every handler; it is decrypted in memory
        /// after loading.
        /// </summary>
        private ObserverConfiguration Configuration;
        private ObserversClient ObserversClient;
        private GrpcChannel Channel;
        /// <summary>
        /// Shared parser fed by DatasourceReceiveData under LockParser; replay of buffered files
        /// uses its own parser instance instead.
        /// </summary>
        private ParserBase Parser;

        #endregion Services

        #region Timers

        /// <summary>
        /// Ping also drives the database availability check in ConnectDatabase.
        /// </summary>
        private Timer PingTimer;
        private Timer PeriodicActionTimer;
        private Timer DatasourceReconnectTimer;
        private Timer AutoconnectSubscribersTimer;
        private Timer LimitingUnrestrictTimer;

        #endregion Timers

        #region Properties

        /// <summary>
        /// Received from the server on successful registration, and used for database checks,
        /// parser creation and the data source's "connectionstring" query.
        /// </summary>
        public string ConnectionString { get; private set; }

        public string ProfileName { get { return Program.ProfileName; } }

        public StreamDataSource Datasource { get; private set; }

        public HubClient HubClient { get; private set; }

        /// <summary>
        /// True only when the configuration was fetched from the server because no local file
        /// existed; only then is the event subscription created.
        /// </summary>
        public bool IsRemote { get; private set; }

        /// <summary>
        /// Starts false and is changed only in ConnectDatabase; DatasourceReceiveData reads it to
        /// choose between parsing and buffering.
        /// </summary>
        private bool IsDatabaseAvailable;

        #endregion Properties

        #region Lock Objects

        /// <summary>
        /// Serialises ParseBlock calls on the shared Parser, since data events may arrive
        /// concurrently.
        /// </summary>
        private readonly object LockParser = new object();
        /// <summary>
        /// The archive and the temporary buffer have separate locks, so a write to one does not
        /// wait on the other.
        /// </summary>
        private readonly object LockWriteCdr = new object();
        private readonly object LockWriteTempCdr = new object();

        #endregion Lock Objects

        #region Public Methods

        /// <summary>
        /// Timers are created first because handlers reached during startup, such as
        /// DatasourceConnectionChanged, call Change on them. Registration must come before
        /// configuration and parser setup, because it supplies ConnectionString.
        /// </summary>
        public async Task StartAsync(CancellationToken cancellationToken)
        {
            //init timers
            DatasourceReconnectTimer = new Timer(DatasourceReconnectTimerElapsed);
            PingTimer = new Timer(PingTimerElapsed);
            AutoconnectSubscribersTimer = new Timer(AutoconnectSubscribersTimerElapsed);
            LimitingUnrestrictTimer = new Timer(LimitingUnrestrictTimerElapsed);

            //init clients
            InitClients();

            //register observer on server
            await RegisterOnServer();

            //load configuration file
            await LoadLocalConfiguration();

            //init subscriber
            if (IsRemote)
            {
                // IsRemote is only known after LoadLocalConfiguration, so the subscription must
                // come after it.
                InitSubscriber();
            }

            //init parser
            InitScripts();
            // Scripts are prepared before the parser exists; the parser's NewCall handler queues
            // NewCallAction, which must already be prepared.
            InitParser();

            //connect to database
            await ConnectDatabase();
            // ConnectDatabase has already set IsDatabaseAvailable before the data source opens, so
            // the first data received is routed correctly; the ping then repeats the check every
            // 20,000 ms.
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite); // start ping timer

            //init tarification datasource
            await InitDatasource();

            //start autoconnect
            AutoconnectSubscribersTimer.Change(AUTOCONNECT_SUBSCRIBERS_INTERVAL, Timeout.Infinite);

            //start limitings queue processing after 1 minute
            LimitingUnrestrictTimer.Change(AUTOCONNECT_SUBSCRIBERS_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Reports and the configuration save both use the gRPC channel, so they run before
        /// Channel.ShutdownAsync.
        /// </summary>
        public async Task StopAsync(CancellationToken cancellationToken)
        {
            await ReportServer("DatabaseDisconnect", ObserversClient.DatabaseDisconnectAsync(new Report
            {
                InstanceName = Program.InstanceName
            }));

            // Pushes the current configuration, including the data source settings while
            // connected, to the server before shutdown.
            await this.SaveConfiguration();

            if (IsRemote)
            {
                Subscriber.Unsubscribe();
            }

            // After shutdown, any later call through the shared clients fails and is caught by the
            // callers' try blocks.
            await Channel.ShutdownAsync();

            PeriodicActionTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            PingTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            DatasourceReconnectTimer?.Change(Timeout.Infinite, Timeout.Infinite);

            Datasource?.Close();

            Parser?.Close();
        }

        /// <summary>
        /// Releases the channel, the ping, periodic and reconnect timers, and the parser; StopAsync
        /// is the place that closes the data source.
        /// </summary>
        public void Dispose()
        {
            Channel?.Dispose();
            PeriodicActionTimer?.Dispose();
            PingTimer?.Dispose();
            Parser?.Dispose();
            DatasourceReconnectTimer?.Dispose();
        }

        #endregion Public Methods

        #region Private Mthods

        #region Utility 

        /// <summary>
        /// Builds the date part of the archive and buffer file names from the local clock, so a new
        /// file starts when the period rolls over.
        /// </summary>
        private string GetCurrentFileNameSuffix()
        {
            switch (Configuration.NewFilePeriod)
            {
                case AutoCreatePeriod.DontCreate:
                    return string.Empty;

                case AutoCreatePeriod.EveryDay:
                    return DateTime.Now.ToString("yyyyMMdd");

                // With CalendarWeekRule.FirstDay and Monday as the first day, week 1 is the week
                // containing 1 January. A date in the year's seventh week yields the four-digit
                // year followed by "07".
                case AutoCreatePeriod.EveryWeek:
                    string year = DateTime.Now.ToString("yyyy");
                    int weekNumber = System.Globalization.DateTimeFormatInfo.CurrentInfo.Calendar.GetWeekOfYear(
                                                        DateTime.Now,
                                                        System.Globalization.CalendarWeekRule.FirstDay,
                                                        DayOfWeek.Monday);
                    // Year and two-digit week are simply concatenated, so the suffix is always six
                    // characters.
                    return year + weekNumber.ToString("00");

                case AutoCreatePeriod.EveryMonth:
                    return DateTime.Now.ToString("yyyyMM");

                case AutoCreatePeriod.EveryYear:
                    return DateTime.Now.ToString("yyyy");

                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// The call is already started by the caller; awaiting it here turns any failure into a log
        /// entry, so reporting never interrupts the work that triggered it.
        /// </summary>
        private async Task ReportServer(string ActionName, Grpc.Core.AsyncUnaryCall<ReportResponse> ReportAction)
        {
            try
            {
                await ReportAction;
            }
            catch (Grpc.Core.RpcException ex)
            {
                Logger.Debug($"Report '{ActionName}' error: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Only NotRegistered triggers recovery; the other error types are logged and the caller
        /// carries on.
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

                // Re-registration also refreshes ConnectionString, and a remote observer
                // resubscribes, which cancels the previous subscription first.
                case ErrorType.NotRegistered:
                    Logger.Error("Observer not registered. Entry point: " + EntryPoint + ". Try to register again");
                    await RegisterOnServer();
                    if (IsRemote)
                    {
                        this.SubscribeToEvents();
                    }
                    break;

                case ErrorType.ConfigurationNotFound:
                    Logger.Error("Observer configuration not found on server. Entry point: " + EntryPoint);
                    break;
            }
        }

        /// <summary>
        /// One channel to Program.MainUrl is shared by the hub, observers and event clients.
        /// </summary>
        private void InitClients()
        {
            Channel = GrpcChannel.ForAddress(Program.MainUrl, new GrpcChannelOptions
            {
                HttpHandler = new System.Net.Http.HttpClientHandler()
            });

            HubClient = new HubClient(Channel);
            ObserversClient = new ObserversClient(Channel);
        }

        /// <summary>
        /// Loops until the server returns a success result, waiting RECONNECT_DATABASE_INTERVAL (20
        /// seconds) after each error result, unexpected result or exception, so startup blocks here
        /// while the server is unreachable.
        /// </summary>
        private async Task RegisterOnServer()
        {
            bool Connected = false;

            while (!Connected)
            {
                try
                {
                    var response = await HubClient.RegisterAsync(new RegisterRequest
                    {
                        TariscopeService = new TariscopeService
                        {
                            InstanceName = Program.InstanceName,
                            ServiceType = ServiceType.Observer
                        }
                    });

                    // The response is a oneof; any case other than Error or Success counts as a
                    // failure and is retried.
                    switch (response.ResultCase)
                    {
                        case RegisterResponse.ResultOneofCase.Error:
                            await ErrorHandler(response.Error, "register");
                            Connected = false;
                            break;

                        case RegisterResponse.ResultOneofCase.Success:
                            ConnectionString = response.Success.ConnectionString;
                            Logger.Status("Observer registered");
                            Logger.Debug("Connection string received");
                            Connected = true;
                            break;

                        default:
                            Logger.Error("Failed to register observer due to error: internal error");
                            Connected = false;
                            break;
                    }
                }
                catch (Grpc.Core.RpcException ex)
                {
                    Logger.Debug($"Register observer error: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
                    Connected = false;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    Connected = false;
                }

                // Connected is false after every failure branch, so the delay runs once per failed
                // attempt.
                if (!Connected)
                {
                    Logger.Status("Unable to connect to register this observer, see messages above");
                    Logger.Status($"Try to register after {(RECONNECT_DATABASE_INTERVAL / 1000)} seconds");
                    await Task.Delay(RECONNECT_DATABASE_INTERVAL);
                }
            }

            // The Start report is sent only after registration succeeds; ReportServer swallows its
            // failure.
            await ReportServer("Start", ObserversClient.StartAsync(new Report
            {
                InstanceName = Program.InstanceName
            }));
        }

        /// <summary>
        /// A local file named after the profile takes precedence; only when it is missing is the
        /// server asked, which is the only path that sets IsRemote.
        /// </summary>
        private async Task LoadLocalConfiguration()
        {
            //load from file
            string ConfigPath = Path.Combine(TariscopeSettings.Configurations.ObserversConfigPath, ProfileName + ".json");

            if (File.Exists(ConfigPath))
            {
                Logger.Status("Try to load local configuration");
                Configuration = ConfigurationLoader.Load<ObserverConfiguration>(ConfigPath);
            }
            else
            {
                Logger.Error("Observer configuration file not found");
                await LoadRemoteConfiguration();
            }

            // Null here means the remote load failed or returned an error, because the local
            // loader's result is only checked at this point.
            if (Configuration == null)
            {
                Program.Exit("Configuration not found");
            }

            // An EquipmentId of 0 is treated as no equipment, since the parser factory and the
            // data source's "pbxid" query both depend on it.
            if (Configuration.EquipmentId == 0)
            {
                Program.Exit("No equipment configured. Please configure profile.");
            }

            // Decryption happens before the logger is reconfigured with the configured level and
            // path; logging earlier in startup uses the logger's prior setup.
            Configuration.Decrypt();
            Logger.Debug("Observer configuration loaded");
            Logger.Configure(TariscopeSettings.Logs.ObserversLogPath, this.ProfileName, Configuration.LogLevel);
            Logger.Status(string.Format($"Log level: {Configuration.LogLevel}"));
        }

        /// <summary>
        /// Every failure, including an Error result, leaves Configuration unchanged, and
        /// LoadLocalConfiguration checks it afterwards.
        /// </summary>
        private async Task LoadRemoteConfiguration()
        {
            Logger.Status("Try to load remote configuration");
            try
            {
                var response = await ObserversClient.GetConfigurationAsync(new ConfigurationRequest
                {
                    InstanceName = Program.InstanceName,
                    ObserverName = ProfileName
                });

                switch (response.ResultCase)
                {
                    case ConfigurationResponse.ResultOneofCase.Error:
                        await ErrorHandler(response.Error, "config");
                        return;

                    case ConfigurationResponse.ResultOneofCase.Config:
                        break;

                    default:
                        Logger.Error("Failed to load observer config due to error: internal error");
                        return;
                }

                // The payload bytes are decoded as UTF-8 JSON; IsRemote is set only after
                // deserialisation succeeds.
                Configuration = JsonConvert.DeserializeObject<ObserverConfiguration>(response.Config.ToStringUtf8());
                IsRemote = true;
            }
            catch (Exception ex)
            {
                Logger.Error("Load remote configuration error:");
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// The inner lookup of the equipment record only logs the parser type; its failures are
        /// logged at debug level and do not stop parser creation.
        /// </summary>
        private void InitParser()
        {
            try
            {
                Logger.Info("Try to init a parser");
                try
                {
                    // The connection is disposed right after the lookup; the parser gets its own
                    // access through ConnectionString.
                    using (var connection = MSSQL.GetNewConnection(ConnectionString))
                    {
                        var pbx = PBXs.Instance(connection).Details(Configuration.EquipmentId);
                        Logger.Status(pbx == null ? "Equipment not found in database" : "Parser type: " + pbx.PBXType);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Debug(string.Format($"Cannot get parser name: {ex}"));
                }

                //init a parser
                Parser = (ParserBase)ParsersFactory.GetParser(Configuration.EquipmentId, ConnectionString);
                // On null the method returns before NewCall is wired, so no new-call reports or
                // scripts follow.
                if (Parser == null)
                {
                    Logger.CriticalError("No parser found, please check your configuration.");
                    return;
                }
                else if (Parser is ParserAuto AutoParser)
                {
                    // An automatic parser raises ParserDetected once it recognises the format; the
                    // handler only logs the detected name.
                    AutoParser.ParserDetected += this.ObserverServiceParserDetected;
                }

                Parser.NewCall += this.ObserverServiceParserNewCall;
            }
            catch (SqlException ex)
            {
                Logger.CriticalError(string.Format($"Cannot initialize parser, Sql error: {ex}"));
            }
        }

        /// <summary>
        /// Only the first entry of each action list is prepared with this service as its host; an
        /// empty list is skipped.
        /// </summary>
        private void InitScripts()
        {
            if (Configuration.OpenPortAction.Any()) { Configuration.OpenPortAction[0].PrepareScript(this); }

            if (Configuration.ClosePortAction.Any()) { Configuration.ClosePortAction[0].PrepareScript(this); }

            if (Configuration.SetSubscriberCosAction.Any()) { Configuration.SetSubscriberCosAction[0].PrepareScript(this); }

            if (Configuration.DepartmentRestrictionChangedAction.Any()) { Configuration.DepartmentRestrictionChangedAction[0].PrepareScript(this); }

            // The periodic timer exists only when a periodic action is configured. It is armed
            // before the script is prepared, with the configured interval as the first delay.
            if (Configuration.PeriodicAction.Any())
            {
                PeriodicActionTimer = new Timer(PeriodicActionTimerElapsed);
                PeriodicActionTimer.Change(Configuration.PeriodicActionInterval, Timeout.Infinite);
                Configuration.PeriodicAction[0].PrepareScript(this);
            }

            if (Configuration.NewCallAction.Any()) { Configuration.NewCallAction[0].PrepareScript(this); }
        }

        /// <summary>
        /// The events client shares the main channel; the OnEvent handler is attached before
        /// subscribing so no event is missed.
        /// </summary>
        private void InitSubscriber()
        {
            EventsClient = new EventsClient(Channel);
            Subscriber = new Subscriber(EventsClient);
            Subscriber.OnEvent += this.SubscriberOnEvent;

            SubscribeToEvents();
        }

        /// <summary>
        /// Called at startup and again after re-registration in ErrorHandler.
        /// </summary>
        private void SubscribeToEvents()
        {
            Logger.Status("Subscribe to main server requests.");

            // Cancelling the previous token stops an older subscription loop, so only one is
            // active after a resubscribe.
            if (SubscriptionCancel != null)
            {
                SubscriptionCancel.Cancel();
            }

            SubscriptionCancel = new CancellationTokenSource();

            // The subscription runs on the thread pool and is not awaited, so the caller returns
            // at once while Subscribe keeps streaming events.
            Task.Run(async () => { await Subscriber.Subscribe(Program.InstanceName, SubscriptionCancel.Token); })
                .ConfigureAwait(false).GetAwaiter();
        }

        /// <summary>
        /// Streams this profile's log file to the server in a client-streaming call; each message
        /// carries the destination path on the server side.
        /// </summary>
        private async Task UploadLog()
        {
            string LogFile = Path.Combine(TariscopeSettings.Logs.ObserversLogPath, Program.ProfileName + ".log");
            string DestinationPath = Path.Combine(TariscopeSettings.Logs.ObserversRemoteLogPath, Program.ProfileName + ".log");

            if (!File.Exists(LogFile))
            {
                return;
            }

            try
            {
                using var Upload = HubClient.UploadLog();
                // FileShare.ReadWrite lets the logger keep writing to the file while it is read.
                using var fs = File.Open(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

                // Chunk size in bytes: a 2,500,000-byte log goes out as three messages of
                // 1,000,000, 1,000,000 and 500,000 bytes.
                const int Length = 1000000;
                var Buffer = new byte[Length];
                int BytesRead;

                // Buffer[0..BytesRead] copies only the bytes filled by this read, so the last,
                // shorter chunk carries no leftover bytes from the previous one.
                while ((BytesRead = await fs.ReadAsync(Buffer)) > 0)
                {
                    await Upload.RequestStream.WriteAsync(new LogUploadRequest
                    {
                        FileName = DestinationPath,
                        Content = Google.Protobuf.ByteString.CopyFrom(Buffer[0..BytesRead])
                    });
                }

                // Completing the request stream tells the server the file is done; awaiting
                // ResponseAsync surfaces any server-side failure to the catch blocks.
                await Upload.RequestStream.CompleteAsync();
                await Upload.ResponseAsync;
            }
            catch (Grpc.Core.RpcException ex)
            {
                Logger.Debug($"Failed to upload log to the server: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Handlers are attached before the first Open, so connection-state and data events raised
        /// while opening are already handled.
        /// </summary>
        private async Task InitDatasource()
        {
            Logger.Status("Try to initialize datasource: " + Configuration.DataSourceType);

            //init datasource
            Datasource = DataSourceFactory.Get(Configuration.DataSourceType);

            // The "Custom" event lets the data source query values from this service, such as the
            // connection string or equipment id.
            Datasource.Custom += this.DatasourceCustom;
            Datasource.ConnectionChanged += this.DatasourceConnectionChanged;
            Datasource.Error += this.DatasourceError;
            Datasource.Message += this.DatasourceMessage;
            Datasource.ReceiveData += this.DatasourceReceiveData;
            Datasource.SaveConfiguration += this.DatasourceSaveConfiguration;

            await ConnectDatasource();
        }

        /// <summary>
        /// Startup-only connect: it keeps retrying every 5 seconds until Open succeeds. The
        /// configuration is reassigned on every attempt, and the server is told of each failure.
        /// </summary>
        private async Task ConnectDatasource()
        {
            bool Connected = false;
            Logger.Status("Try to connect to datasource");

            while (!Connected)
            {
                try
                {
                    Datasource.Configuration = Configuration.DataSourceConfiguration;
                    Datasource.Open();
                    Connected = true;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    Connected = false;
                }

                // A failure reports DatasourceDisconnect on every attempt, not just the first.
                if (!Connected)
                {
                    Logger.Status("Unable to open datasource connection, see messages above");
                    Logger.Status($"Try to reconnect after {(RECONNECT_DATASOURCE_INTERVAL / 1000)} seconds.");
                    await ReportServer("DatasourceDisconnect", ObserversClient.DatasourceDisconnectAsync(new Report
                    {
                        InstanceName = Program.InstanceName
                    }));

                    await Task.Delay(RECONNECT_DATASOURCE_INTERVAL);
                }
            }

            await ReportServer("DatasourceConnect", ObserversClient.DatasourceConnectAsync(new Report { InstanceName = Program.InstanceName }));
        }

        /// <summary>
        /// A single attempt used by the reconnect timer; on failure it re-arms that timer, which
        /// makes the timer-driven retry loop run until Open succeeds.
        /// </summary>
        private async Task ConnectCdrSource()
        {
            try
            {
                Logger.Status("Try to connect to datasource");

                Datasource.Configuration = Configuration.DataSourceConfiguration;
                Datasource.Open();
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to open datasource connection:");
                Logger.Exception(ex);
                await QueueReconnectCdrSource();
            }
        }

        /// <summary>
        /// Arms the one-shot reconnect timer with the configured interval and reports the
        /// disconnect; it does not attempt the connection itself.
        /// </summary>
        private async Task QueueReconnectCdrSource()
        {
            DatasourceReconnectTimer.Change(Configuration.DataSourceReconnectInterval, Timeout.Infinite);
            await ReportServer("DatasourceDisconnect", ObserversClient.DatasourceDisconnectAsync(new Report
            {
                InstanceName = Program.InstanceName
            }));
        }

        /// <summary>
        /// The data source settings are copied back only while it is connected, so settings from a
        /// failed connection are not persisted. The result of ToSave is encrypted and sent as JSON
        /// under this profile's name.
        /// </summary>
        private async Task SaveConfiguration()
        {
            try
            {
                //save datasource configuration
                if (Datasource.IsConnected())
                {
                    // The data source may have changed its own configuration while running, which
                    // this copies back before saving.
                    Configuration.DataSourceConfiguration = Datasource.Configuration;
                }

                // Encryption is applied to the object returned by ToSave just before serialising.
                var config = Configuration.ToSave();
                config.Encrypt();

                await ObserversClient.SetConfigurationAsync(new ConfigurationSetRequest
                {
                    InstanceName = Program.InstanceName,
                    ObserverName = ProfileName,
                    Config = JsonConvert.SerializeObject(config)
                });
            }
            catch (Grpc.Core.RpcException ex)
            {
                Logger.Debug($"Save configuration error: Code - {ex.Status.StatusCode}, Detail - {ex.Status.Detail}");
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Dispatches by name; names without a case, such as other configured action lists, are
        /// ignored without a log entry.
        /// </summary>
        private void QueueScript(string Name, NewCallActionParameters call = null)
        {
            if (Configuration == null)
            {
                Logger.Error("Unable to queue the script because the configuration is not initialized.");
                return;
            }
            try
            {
                switch (Name)
                {
                    case "PeriodicAction":
                        Configuration.PeriodicAction.QueueScript();
                        break;

                    case "NewCallAction":
                        Configuration.NewCallAction.QueueScript(null, call);
                        break;

                    case "OpenPortAction":
                        Configuration.OpenPortAction.QueueScript();
                        break;

                    case "ClosePortAction":
                        Configuration.ClosePortAction.QueueScript();
                        break;

                    case "DatabaseUnavailableAction":
                        Configuration.DatabaseUnavailableAction.QueueScript();
                        break;
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Queue script error:");
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Runs the queued restriction actions after a call whose returncode field converts to 2. A
        /// missing field or a value that does not convert throws, and that is logged at debug level
        /// only.
        /// </summary>
        private void ProcessLimiting(ReturnCall call)
        {
            try
            {
                if (Convert.ToInt32(call.Fields["returncode"]) == 2)
                {
                    var Controller = new RestrictionController(Configuration, this);
                    Controller.ProcessQueuedActions();
                }
            }
            catch (Exception ex)
            {
                Logger.Debug(ex.ToString());
            }
        }

        /// <summary>
        /// Replays buffered files on a thread-pool thread, so ConnectDatabase is not held up. It
        /// creates its own parser from the factory and does not take LockParser.
        /// </summary>
        private void ParseBufferedCDRs()
        {
            System.Threading.ThreadPool.QueueUserWorkItem(async (o) =>
            {
                try
                {
                    // The pattern matches the names written by AppendTemporaryCdrFile with any
                    // period suffix; with no suffix the file is just ProfileName.cdr.tmp, which
                    // still matches.
                    string[] fileNames = Directory.GetFiles(Configuration.CdrPath, $"{this.ProfileName}*.cdr.tmp");

                    if (fileNames.Any())
                    {
                        // Nothing is created when no buffered files exist.
                        iPBXModule parserc = ParsersFactory.GetParser(Configuration.EquipmentId, this.ConnectionString);
                        await ParseFiles(fileNames, parserc);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            });
        }

        /// <summary>
        /// Files are processed in the order returned, each read in blocks of up to 64 KB. A file is
        /// deleted only after it has been fully parsed; if ParseBlock throws, that file stays and
        /// the remaining files are skipped until the next replay.
        /// </summary>
        private async Task ParseFiles(string[] FileNames, iPBXModule parser)
        {
            const int bufferSize = 64 * 1024;

            foreach (string filename in FileNames)
            {
                Logger.Warning($"Processing buffered CDR: {filename}");

                using (var savedCdrStream = new FileStream(filename, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 4096, true))
                {
                    byte[] bytesBuffer = new byte[bufferSize + 1];
                    int bytesRead = await savedCdrStream.ReadAsync(bytesBuffer.AsMemory(0, bufferSize));

                    while (bytesRead > 0)
                    {
                        // Take(bytesRead) hands the parser exactly the bytes read, so a short
                        // final block, such as 10,000 bytes, carries no leftovers from the
                        // previous block.
                        parser.ParseBlock(bytesBuffer.Take(bytesRead).ToArray());
                        bytesRead = await savedCdrStream.ReadAsync(bytesBuffer, 0, bufferSize);
                    }
                }

                // Deleting after the stream is disposed avoids deleting a file that is still open
                // here.
                File.Delete(filename);
                Logger.Warning("Processing buffered CDR compete.");
            }
        }

        /// <summary>
        /// Keeps a raw archive of everything received, whether or not the database is up; errors
        /// are logged and never stop parsing.
        /// </summary>
        private void AppendCdrFile(byte[] Data)
        {
            try
            {
                // DontCreate disables the archive entirely, because its suffix would be empty
                // anyway.
                if (Configuration.NewFilePeriod != AutoCreatePeriod.DontCreate)
                {
                    lock (LockWriteCdr)
                    {
                        string NameSuffix = GetCurrentFileNameSuffix();

                        if (!Directory.Exists(Configuration.CdrPath))
                        {
                            Directory.CreateDirectory(Configuration.CdrPath);
                        }

                        // The name is ProfileName plus the period suffix plus ".cdr". A monthly
                        // period, for example, appends the four-digit year and two-digit month, so
                        // a new archive file begins each month.
                        using var fs = File.Open(Path.Combine(Configuration.CdrPath, this.ProfileName + NameSuffix + ".cdr"),
                            FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
                        fs.Write(Data, 0, Data.Length);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to save RAW CDR: {0}", ex.Message);
            }
        }

        /// <summary>
        /// Buffers data while the database is unavailable. Unlike the archive, it is written for
        /// every period setting, and ParseBufferedCDRs replays it later.
        /// </summary>
        private void AppendTemporaryCdrFile(byte[] Data)
        {
            try
            {
                lock (LockWriteTempCdr)
                {
                    string NameSuffix = GetCurrentFileNameSuffix();
                    // FileMode.Append creates the file if it is missing and adds to the end of an
                    // existing one.
                    using var fs = File.Open(Path.Combine(Configuration.CdrPath, this.ProfileName + NameSuffix + ".cdr.tmp"),
                        FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
                    fs.Write(Data, 0, Data.Length);
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to save temp RAW CDR: {0}", ex.Message);
            }
        }

        #endregion Utility

        #region Handlers

        #region Timers

        /// <summary>
        /// Opening a connection is the availability test. Only state changes act: becoming
        /// available replays buffered files and reports DatabaseConnect, and becoming unavailable
        /// queues DatabaseUnavailableAction and reports DatabaseDisconnect.
        /// </summary>
        private async Task ConnectDatabase()
        {
            try
            {
                //simple connection check
                using (var connection = MSSQL.GetNewConnection(this.ConnectionString))
                {
                    //database connection ok
                    if (!this.IsDatabaseAvailable)
                    {
                        Logger.Status("Database connection successful");
                        this.IsDatabaseAvailable = true;
                        this.ParseBufferedCDRs();
                        await ReportServer("DatabaseConnect", ObserversClient.DatabaseConnectAsync(new Report
                        {
                            InstanceName = Program.InstanceName
                        }));
                    }
                }
            }
            catch (Exception ex)
            {
                // IsDatabaseAvailable starts false, so a failure at startup or a repeated failure
                // does not queue the script or report again.
                if (this.IsDatabaseAvailable)
                {
                    Logger.Error(string.Format($"Database connection fail, try reconnect every {RECONNECT_DATABASE_INTERVAL / 1000} seconds"));
                    this.IsDatabaseAvailable = false;
                    this.QueueScript("DatabaseUnavailableAction");
                    await ReportServer("DatabaseDisconnect", ObserversClient.DatabaseDisconnectAsync(new Report
                    {
                        InstanceName = Program.InstanceName
                    }));
                }
            }
        }

        /// <summary>
        /// Pings the server, then rechecks the database. A failed ping is logged and does not skip
        /// the database check.
        /// </summary>
        private async void PingTimerElapsed(object state)
        {
            // Stops the timer while the awaits run, so the next tick comes
            // RECONNECT_DATABASE_INTERVAL after this one finishes rather than overlapping it.
            PingTimer.Change(Timeout.Infinite, Timeout.Infinite);
            try
            {
                var response = await HubClient.PingAsync(new PingRequest { InstanceName = Program.InstanceName });

                switch (response.ResultCase)
                {
                    case PingResponse.ResultOneofCase.Error:
                        await ErrorHandler(response.Error, "ping");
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

            // A NotRegistered ping error re-registers first in ErrorHandler, which may refresh
            // ConnectionString before this check.
            await ConnectDatabase();
            PingTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Re-arms only after queuing, so the interval is measured from the end of each run.
        /// </summary>
        private void PeriodicActionTimerElapsed(object state)
        {
            PeriodicActionTimer.Change(Timeout.Infinite, Timeout.Infinite);

            this.QueueScript("PeriodicAction");
            PeriodicActionTimer.Change(Configuration.PeriodicActionInterval, Timeout.Infinite);
        }

        /// <summary>
        /// The timer is stopped before the attempt; ConnectCdrSource re-arms it on failure, and a
        /// Connected state event also stops it.
        /// </summary>
        private async void DatasourceReconnectTimerElapsed(object state)
        {
            DatasourceReconnectTimer.Change(Timeout.Infinite, Timeout.Infinite);
            await ConnectCdrSource();
        }

        /// <summary>
        /// Checks every 20 seconds after the first 60; when the scheduled time has passed, it
        /// advances that time by one period, lifts restrictions and saves the configuration. Each
        /// tick advances the time by one step only, so a time three days behind with EveryDay runs
        /// on three consecutive ticks. For DontCreate the time is not advanced.
        /// </summary>
        private async void AutoconnectSubscribersTimerElapsed(object state)
        {
            //check for date
            if (DateTime.Now > Configuration.NextSubscribersAutoConnect)
            {
                Logger.Debug("Check for irrelevant restrictions");

                //calculate next autoconnect
                switch (Configuration.SubscribersAutoConnectPeriod)
                {
                    case AutoCreatePeriod.EveryDay:
                        Configuration.NextSubscribersAutoConnect = Configuration.NextSubscribersAutoConnect.AddDays(1);
                        break;

                    case AutoCreatePeriod.EveryWeek:
                        Configuration.NextSubscribersAutoConnect = Configuration.NextSubscribersAutoConnect.AddDays(7);
                        break;

                    case AutoCreatePeriod.EveryMonth:
                        Configuration.NextSubscribersAutoConnect = Configuration.NextSubscribersAutoConnect.AddMonths(1);
                        break;

                    case AutoCreatePeriod.EveryYear:
                        Configuration.NextSubscribersAutoConnect = Configuration.NextSubscribersAutoConnect.AddYears(1);
                        break;
                }

                //connect subscribers
                try
                {
                    var Controller = new RestrictionController(Configuration, this);
                    Controller.UnrestrictRestrictedEntities();
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }

                //save observer configuration
                await this.SaveConfiguration();
            }

            // Re-armed whether or not the scheduled time had passed.
            AutoconnectSubscribersTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        /// <summary>
        /// Runs queued restriction actions every 20 seconds, the same work ProcessLimiting triggers
        /// after a matching call; errors are logged and the timer is re-armed regardless.
        /// </summary>
        private void LimitingUnrestrictTimerElapsed(object state)
        {
            try
            {
                var Controller = new RestrictionController(Configuration, this);
                Controller.ProcessQueuedActions();
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            LimitingUnrestrictTimer.Change(RECONNECT_DATABASE_INTERVAL, Timeout.Infinite);
        }

        #endregion Timers

        #region ParserEvents

        private void ObserverServiceParserDetected(object sender, ParserDetectedEventArgs e)
        {
            Logger.Status(string.Format($"Parser type detected: {e.Parser.PBXName}"));
        }

        /// <summary>
        /// Raised by the parser after a call is saved. Limiting runs first, then the server
        /// reports, then the NewCallAction script with the call id.
        /// </summary>
        private async void ObserverServiceParserNewCall(object sender, NewCallEventArgs e)
        {
            try
            {
                Logger.Debug("New call was saved to database: {0}", e.Id);

                //process limitings if the call is restringer
                this.ProcessLimiting(e.content);

                // Two separate reports are sent for each call: a plain count report and one
                // carrying the call id.
                await ReportServer("CdrReceived", ObserversClient.CdrReceivedAsync(new Report
                {
                    InstanceName = Program.InstanceName
                }));
                await ReportServer("CallReceived", ObserversClient.CallReceivedAsync(new CallReport
                {
                    InstanceName = Program.InstanceName,
                    CallId = e.Id
                }));

                // Calls without a configured NewCallAction still reach QueueScript, which leaves
                // the handling to the action list.
                this.QueueScript("NewCallAction", new NewCallActionParameters(e.Id));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        #endregion ParserEvents

        #region DatasourceEvents

        /// <summary>
        /// Answers the data source's queries; the type is matched case-insensitively, and unknown
        /// types leave ReturnValue as it was.
        /// </summary>
        private void DatasourceCustom(object sender, DataSourceCustomEventArgs e)
        {
            switch (e.EventType.ToLower())
            {
                case "connectionstring":
                    e.ReturnValue = this.ConnectionString;
                    break;

                case "pbxid":
                    e.ReturnValue = this.Configuration.EquipmentId;
                    break;
            }
        }

        /// <summary>
        /// Closed reports the drop, schedules a timed reconnect and queues ClosePortAction.
        /// Connected cancels any pending reconnect, reports it and queues OpenPortAction; other
        /// states are ignored.
        /// </summary>
        private async void DatasourceConnectionChanged(object sender, DataSourceConnectionEventArgs e)
        {
            try
            {
                switch (e.NewState)
                {
                    case DataSourceConnectionState.Closed:
                        await ReportServer("DatasourceDisconnect", ObserversClient.DatasourceDisconnectAsync(new Report
                        {
                            InstanceName = Program.InstanceName
                        }));
                        await this.QueueReconnectCdrSource();
                        this.QueueScript("ClosePortAction");
                        break;

                    case DataSourceConnectionState.Connected:
                        // Stopping the timer first keeps a scheduled retry from reopening an
                        // already connected source.
                        DatasourceReconnectTimer.Change(Timeout.Infinite, Timeout.Infinite);
                        await ReportServer("DatasourceConnect", ObserversClient.DatasourceConnectAsync(new Report
                        {
                            InstanceName = Program.InstanceName
                        }));
                        this.QueueScript("OpenPortAction");
                        break;

                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        private void DatasourceError(object sender, DataSourceMessageEventArgs e)
        {
            Logger.Error(e.Text);
        }

        private void DatasourceMessage(object sender, DataSourceMessageEventArgs e)
        {
            Logger.Status(e.Text);
        }

        /// <summary>
        /// Each block is first archived, then parsed or buffered depending on database state, then
        /// passed to any running script; an exception in one step skips the steps after it for that
        /// block.
        /// </summary>
        private void DatasourceReceiveData(object sender, DataSourceReceiveEventArgs e)
        {
            try
            {
                // Archiving comes first, so the raw data is kept even if parsing throws.
                this.AppendCdrFile(e.Data);

                // The flag is read without a lock. A block arriving while the state changes is
                // simply parsed or buffered according to the value read here.
                if (IsDatabaseAvailable)
                {
                    //parse and save tariff record
                    lock (LockParser)
                    {
                        Parser.ParseBlock(e.Data);
                    }
                }
                else
                {
                    //save tariff data to temporary buffer
                    this.AppendTemporaryCdrFile(e.Data);
                }

                //pass data to the running script
                if (Scripting.Extensions.RunningScript != null)
                {
                    // The running script sees the raw bytes whether they were parsed or buffered.
                    Scripting.Extensions.RunningScript.Script.ReceiveData(e.Data);
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Raised when the data source wants its settings persisted; it uses the same save path as
        /// shutdown.
        /// </summary>
        private async void DatasourceSaveConfiguration(object sender, EventArgs e)
        {
            await this.SaveConfiguration();
        }

        #endregion DatasourceEvents

        #region SubscriberEvents

        /// <summary>
        /// Handles commands pushed by the server over the subscription; Info events are accepted
        /// and ignored.
        /// </summary>
        private async void SubscriberOnEvent(object sender, PostEnvetArgsHandler e)
        {
            switch (e.Event.Type)
            {
                case EventType.StopService:
                    Logger.Status("Request to STOP from main server.");
                    // Stops the service fully, including the configuration save and channel
                    // shutdown, before the process exit is requested.
                    await this.StopAsync(new CancellationTokenSource().Token);
                    Program.Exit("Exit request from main server.");
                    break;

                case EventType.GetLog:
                    Logger.Status("Request to LOG from main server.");
                    await this.UploadLog();
                    break;

                case EventType.Info:
                    break;
            }
        }

        #endregion SubscriberEvents

        #endregion Handlers

        #endregion Private Mthods
    }
}
