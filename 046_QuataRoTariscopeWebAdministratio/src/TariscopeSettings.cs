/*
 * Gathers in one static place the file-system locations, external links, server options, log and
 * config file paths, and SQL Server connection helpers. Most folder getters create their directory
 * each time they are read, so callers always receive a path that exists; the private readonly
 * fields behind them are computed once, when their nested class is initialized. Paths.Root and
 * Connection.ConnectionString have no defaults and must be assigned before the members built on
 * them are used. Many paths rest on TariscopeCommonPath.GetTariscopeCommonFolder.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Tariscope.Common;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Settings
{
    public class TariscopeSettings
    {
        /// <summary>
        /// Takes the folder of the service's file and goes one level up: a service at
        /// C:\A\B\svc.exe gives C:\A\FlowCollector\tsNetFlowCollector.exe. These static fields are
        /// evaluated together when TariscopeSettings is first used, so a null ServiceFullPath makes
        /// Directory.GetParent throw and surfaces as a TypeInitializationException.
        /// </summary>
        public static string FlowCollectorSvcPath = Directory.GetParent(Path.GetDirectoryName(TariscopeFlowCollectorConfiguration.ServiceFullPath)).FullName + @"\FlowCollector\tsNetFlowCollector.exe";
        public static string FlowCollectorLogPath = Path.Combine(IPCollector.FlowCollectorConfig.LogPath, "tariscope.log");
        /// <summary>
        /// Uses the same base folder, with the separator chosen by OS and a trailing separator
        /// kept: a service path of /opt/ts/jobs/svc gives /opt/ts/Views/Standard/ on Linux.
        /// </summary>
        public static string StandartViewsPath = Directory.GetParent(Path.GetDirectoryName(TariscopeJobsServiceConfiguration.ServiceFullPath)).FullName + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? @"\Views\Standard\" : @"/Views/Standard/");
        public static string SharedViewsPath = Directory.GetParent(Path.GetDirectoryName(TariscopeJobsServiceConfiguration.ServiceFullPath)).FullName + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? @"\Views\Shared\": @"/Views/Shared/");
        public static string RootViewsPath = Directory.GetParent(Path.GetDirectoryName(TariscopeJobsServiceConfiguration.ServiceFullPath)).FullName + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? @"\Views\" : @"/Views/");
        public static string PersonalAreaViewsPath = Directory.GetParent(Path.GetDirectoryName(TariscopeJobsServiceConfiguration.ServiceFullPath)).FullName + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? @"\Views\Abonents\" : @"/Views/Abonents/");

        public static class Links
        {
            public static string Tariscope { get { return "https://product.example/"; } }

            public static string DefaultDownloadLink { get { return "https://product.example/download/download.html"; } }

            public static string VersionFile { get { return @"http://www.vendor.example/ol/version.xml"; } }

            public static string TelephoneCodesBase {  get { return @"http://vendor.example/files/TelephoneCodes150K.7z"; } }
            public static string TelephoneProviderOnline { get { return @"http://vendor.example/ol/45/master.json"; } }
        }

        public static class Paths
        {
            /// <summary>
            /// Computed once; the getter below checks again on every read, so a deleted folder is
            /// recreated.
            /// </summary>
            private static readonly string _NanoCommonFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "nano");
            public static string NanoCommonFolder
            {
                get
                {
                    if (!Directory.Exists(_NanoCommonFolder))
                        Directory.CreateDirectory(_NanoCommonFolder);

                    return _NanoCommonFolder;
                }
            }

            /// <summary>
            /// While Root is null, Path.Combine throws ArgumentNullException for Microservices and
            /// every service path built on it.
            /// </summary>
            public static string Root { get; set; }

            /// <summary>
            /// These getters are recomputed on every read, so a later change to Root is reflected
            /// at once.
            /// </summary>
            public static string Microservices { get { return Path.Combine(Root, "Microservices"); } }
            public static string ObserverService { get { return Path.Combine(Microservices, "Tariscope.Observer.dll"); } }
            public static string ReporterService { get { return Path.Combine(Microservices, "Tariscope.Reporter.dll"); } }
            public static string SchedulerService { get { return Path.Combine(Microservices, "Tariscope.Scheduler.dll"); } }
            public static string HotelSystemsService { get { return Path.Combine(Microservices, "Tariscope.HotelSystems.dll"); } }
            public static string AIService { get { return Path.Combine(Microservices, "Tariscope.AI.dll"); } }

            /// <summary>
            /// Recomputed on every read and, unlike the report folders below, never created on
            /// disk.
            /// </summary>
            public static string ObserverScripts { get { return Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "ObserverScripts"); } }
            public static string HotelSystemsScripts { get { return Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "HotelSystemsScripts"); } }

            private static readonly string _ReportsPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "Reports");
            public static string ReportsPath
            {
                get
                {
                    // Depends on the current thread's CurrentCulture, so two threads can get
                    // different folders: de-AT maps to Reports/de, while fr-FR falls back to
                    // Reports/en.
                    string folder = CultureInfo.CurrentCulture.TwoLetterISOLanguageName switch
                    {
                        "ru" => Path.Combine(_ReportsPath, "ru"),
                        "uk" => Path.Combine(_ReportsPath, "uk"),
                        "de" => Path.Combine(_ReportsPath, "de"),
                        _ => Path.Combine(_ReportsPath, "en"),
                    };

                    // CreateDirectory also creates a missing Reports parent.
                    if (!Directory.Exists(folder))
                        Directory.CreateDirectory(folder);

                    return folder;
                }
            }

            private static readonly string _SharedReportsPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "SharedReports");
            public static string SharedReportsPath
            {
                get
                {
                    if (!Directory.Exists(_SharedReportsPath))
                        Directory.CreateDirectory(_SharedReportsPath);

                    return _SharedReportsPath;
                }
            }

            private static readonly string _UserReportsPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "UserReports");
            public static string UserReportsPath
            {
                get
                {
                    if (!Directory.Exists(_UserReportsPath))
                        Directory.CreateDirectory(_UserReportsPath);

                    return _UserReportsPath;
                }
            }

            private static readonly string _TempReportsFolder = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "TempReports");
            public static string TempReportsFolder
            {
                get
                {
                    if (!Directory.Exists(_TempReportsFolder))
                        Directory.CreateDirectory(_TempReportsFolder);

                    return _TempReportsFolder;
                }
            }

            /// <summary>
            /// Resolved against the running application's base directory rather than the common
            /// folder.
            /// </summary>
            public static string ClearDatabase = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Database", "Tariscope_clear.bak");

            /// <summary>
            /// Plain static fields: evaluated once when Paths is initialized, and neither folder
            /// nor file is created.
            /// </summary>
            public static string DatabaseMDF = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "tariscope.mdf");
            public static string DatabaseLDF = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "tariscope_log.ldf");
        }

        public static class Server
        {
            /// <summary>
            /// These settings start with no values except ApiTokenDaysValid.
            /// </summary>
            public static string InstanceName { get; set; }
            public static string Environment { get; set; }
            public static bool KestrelLogger { get; set; }
            public static KestrelLogPeriod KestrelLoggerPeriod { get; set; }
            /// <summary>
            /// Defaults to one day; as a double it can also hold fractions of a day.
            /// </summary>
            public static double ApiTokenDaysValid { get; set; } = 1;

            /// <summary>
            /// Its language codes match the ru, uk and de cases of Paths.ReportsPath, and en is
            /// that getter's fallback.
            /// </summary>
            public static readonly List<string> Cultures = new List<string>() { "en-US", "ru-RU", "de-DE", "uk-UA" };

            public static class StartupServices
            {
                public static bool Reporter { get; set; }
                public static bool Scheduler { get; set; }
            }
        }

        public static class Logs
        {
            /// <summary>
            /// The Kestrel, Observers and Security paths below are built from this field directly.
            /// Reading them does not go through LogPath, but CreateDirectory still creates a
            /// missing Logs parent.
            /// </summary>
            private static readonly string _LogPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "Logs");
            public static string LogPath
            {
                get
                {
                    if (!Directory.Exists(_LogPath))
                        Directory.CreateDirectory(_LogPath);

                    return _LogPath;
                }
            }

            private static readonly string _KestrelLogPath = Path.Combine(_LogPath, "Kestrel");
            public static string KestrelLogPath
            {
                get
                {
                    if (!Directory.Exists(_KestrelLogPath))
                        Directory.CreateDirectory(_KestrelLogPath);

                    return _KestrelLogPath;
                }
            }

            private static readonly string _ObserversLogPath = Path.Combine(_LogPath, "Observers");
            public static string ObserversLogPath
            {
                get
                {
                    if (!Directory.Exists(_ObserversLogPath))
                        Directory.CreateDirectory(_ObserversLogPath);

                    return _ObserversLogPath;
                }
            }

            /// <summary>
            /// Built from the ObserversLogPath property rather than the field, so initializing Logs
            /// creates the Logs and Observers folders as a side effect. This works only because
            /// _ObserversLogPath is declared, and therefore initialized, earlier in the class.
            /// </summary>
            private static readonly string _ObserversRemoteLogPath = Path.Combine(ObserversLogPath, "Remote");
            public static string ObserversRemoteLogPath
            {
                get
                {
                    if (!Directory.Exists(_ObserversRemoteLogPath))
                        Directory.CreateDirectory(_ObserversRemoteLogPath);

                    return _ObserversRemoteLogPath;
                }
            }

            /// <summary>
            /// The level the main server's log is configured with at start.
            /// </summary>
            public static LogLevels MinLogLevel { get; set; } = LogLevels.Status;

            /// <summary>
            /// Base log names without a folder or extension.
            /// </summary>
            public static string MainLogFile = "Main";
            public static string ReporterLogFile = "Reporter";
            public static string SchedulerLogFile = "Scheduler";
            public static string GuardianLogFile = "Guardian";
            public static string WatchdogLogFile = "Watchdog";
            public static string ForecastingLogFile = "Forecasting";
            public static string HotelSystemsLogFile = "HotelSystems";

            /// <summary>
            /// Shared by both security log getters below; each one creates this folder on demand
            /// and returns a fixed file name inside it.
            /// </summary>
            private static readonly string _SecurityLogs = Path.Combine(_LogPath, "Security");

            /// <summary>
            /// These are settings only; the getters below return their paths whatever these flags
            /// hold.
            /// </summary>
            public static bool IsEnabledAuthorizationInfoLog { get; set; }
            public static bool IsEnabledClearLogInfoLog { get; set; }

            public static string AuthorizationInfoLog
            {
                get {
                     if (!Directory.Exists(_SecurityLogs))
                        Directory.CreateDirectory(_SecurityLogs);

                    return Path.Combine(_SecurityLogs, "570A4D88-AF32-4575-A473-96945E93965C.log");
                }
            }
            public static string ClearLogInfoLog
            {
                get
                {
                    if (!Directory.Exists(_SecurityLogs))
                        Directory.CreateDirectory(_SecurityLogs);

                    return Path.Combine(_SecurityLogs, "AB9E0470-69B0-421B-94C7-0377613502F6.log");
                }
            }
        }

        public static class Configurations
        {
            /// <summary>
            /// _ObserversConfigPath and the settings file paths below are all derived from this
            /// folder.
            /// </summary>
            private static readonly string _ConfigPath = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "Configs");
            public static string ConfigPath
            {
                get
                {
                    if (!Directory.Exists(_ConfigPath))
                        Directory.CreateDirectory(_ConfigPath);

                    return _ConfigPath;
                }
            }

            private static readonly string _ObserversConfigPath = Path.Combine(_ConfigPath, "Observers");
            public static string ObserversConfigPath
            {
                get
                {
                    if (!Directory.Exists(_ObserversConfigPath))
                        Directory.CreateDirectory(_ObserversConfigPath);

                    return _ObserversConfigPath;
                }
            }

            /// <summary>
            /// Initialized by reading ConfigPath, so the first use of Configurations creates the
            /// Configs folder. These file paths are fixed at that moment and are not created as
            /// files.
            /// </summary>
            public static string PersonalAreaConfigPath = Path.Combine(ConfigPath, "pa_settings.json");
            public static string ServiceCareConfigPath = Path.Combine(ConfigPath, "sc_settings.json");
            public static string MaileClientConfigPath = Path.Combine(ConfigPath, "mc_settings.json");
            public static string WatchdogConfigPath = Path.Combine(ConfigPath, "wd_settings.json");
            public static string PredictionConfigPath = Path.Combine(ConfigPath, "pd_settings.json");
            public static string GuardianConfigPath = Path.Combine(ConfigPath, "gd_settings.json");
            public static string HotelSystemsConfigPath = Path.Combine(ConfigPath, "hs_settings.json");
        }

        public static class Connection
        {
            public static string ConnectionString { get; set; }

            /// <summary>
            /// Returns an opened connection that the caller then owns and must dispose. If opening
            /// fails, two entries are logged and the original exception is rethrown with its stack
            /// trace intact.
            /// </summary>
            public static SqlConnection GetConnection()
            {
                try
                {
                    SqlConnection cn = new(ConnectionString);
                    cn.Open();

                    // This only logs; the connection is returned whatever its state.
                    if (cn?.State != System.Data.ConnectionState.Open)
                        Logger.Status("Connection to Tariscope database is not open.");

                    return cn;
                }
                catch (Exception ex)
                {
                    Logger.Status("Cannot open connection to Tariscope database.");
                    Logger.Exception(ex);
                    throw;
                }
            }

            /// <summary>
            /// Unlike the other two methods, nothing is caught or logged here, so open failures
            /// reach the awaiting caller directly.
            /// </summary>
            public static async Task<SqlConnection> GetConnectionAsync()
            {
                SqlConnection cn = new(ConnectionString);
                await cn.OpenAsync();

                return cn;
            }

            public static SqlConnection GetMasterConnection()
            {
                try
                {
                    // Keeps every setting of ConnectionString but changes the database:
                    // Server=s;Database=tariscope becomes Data Source=s;Initial Catalog=master.
                    SqlConnectionStringBuilder csb = new(ConnectionString)
                    {
                        InitialCatalog = "master"
                    };

                    SqlConnection cn = new(csb.ConnectionString);
                    cn.Open();

                    if (cn?.State != System.Data.ConnectionState.Open)
                        Logger.Status("Connection to Master database is not open.");

                    return cn;
                }
                catch (Exception ex)
                {
                    Logger.Status("Cannot open connection to Master database.");
                    Logger.Exception(ex);
                    throw;
                }
            }
        }
    }
}
