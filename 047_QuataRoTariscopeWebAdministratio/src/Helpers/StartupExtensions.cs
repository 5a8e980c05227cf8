/*
 * Prepares the web administration host at startup. It copies configuration into the static
 * TariscopeSettings, creates or upgrades the SQL Server database, registers services, filters,
 * hosted services and authorization policies, sets up middleware, and opens Kestrel endpoints with
 * certificates taken from a file or a store. LoadTariscopeConfiguration has to run first, because
 * AttachDatabase, UpgradeDatabase and AddDatabase all read
 * TariscopeSettings.Connection.ConnectionString when they are called. UseLicense and UseDatabase
 * need a live TariscopeDatabaseContext, so they run after the service provider has been built.
 * ConfigureKestrel reads its own Startup keys and uses LoadFromFile or LoadFromStore for every TLS
 * endpoint.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Server.Kestrel.Core;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Options;
using OfficeOpenXml;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseVersion;
using QuataRo.Tariscope.WebAdministration.Database;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Dashboard.Managers;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.LDAP.Managers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.DeviceWizard;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.AI;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Middlewares;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Settings.Models;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    /// <summary>
    /// Extension methods meant to be chained from the host's startup code; most of them return the
    /// same builder they receive.
    /// </summary>
    public static class StartupExtensions
    {
        #region Extension methods

        /// <summary>
        /// Registers the hardware identity and license services once for the whole process, plus
        /// two background services that the host starts with the application.
        /// </summary>
        public static IServiceCollection AddLicense(this IServiceCollection services)
        {
            services.AddSingleton<HardwareIdentityService>();
            services.AddSingleton<LicenseService>();

            // Registering them as IHostedService means the generic host starts them at startup and
            // stops them at shutdown; no code calls them directly.
            services.AddSingleton<IHostedService, InternetCheckerService>();
            services.AddSingleton<IHostedService, VersionCheckerService>();

            return services;
        }

        /// <summary>
        /// Collects the database version and the SQL Server instance name and passes both to
        /// VersionCheckerService; it returns the builder unchanged so the call can be chained.
        /// </summary>
        public static async Task<IApplicationBuilder> UseLicense(this IApplicationBuilder app, TariscopeDatabaseContext db, SQLManager sqlManager)
        {
            // Find looks the row up by primary key, and the null-conditional makes a missing
            // "Version" row give "NaN" rather than throw.
            string db_version = db.Settings.Find("Version")?.Value ?? "NaN";
            string server_name = "NaN";
            sqlManager.SetCancelationToken();
            // The query result comes back as HTML tables; if no table is returned, server_name
            // stays "NaN".
            var sql_result = await sqlManager.Execute(new() { "SELECT @@SERVERNAME" });
            if (sql_result.HTMLTables.Count > 0)
            {
                // Takes cell [1, 0] of the first returned table as the server name.
                server_name = sql_result.HTMLTables.First()[1, 0];
            }

            // VersionCheckerService gets both values through a static Configure call, so the
            // hosted instance registered in AddLicense can see them whichever way it was created.
            VersionCheckerService.Configure(db_version, server_name);
            return app;
        }

        /// <summary>
        /// Builds the configuration and copies the values the application needs into the static
        /// TariscopeSettings, then loads the Personal Area settings file into PASettings.Instance.
        /// </summary>
        public static Microsoft.Extensions.Configuration.IConfigurationRoot LoadTariscopeConfiguration(this IWebHostEnvironment env)
        {
            // User secrets are resolved from the content root, and then the base path switches to
            // the binary folder so the appsettings files are found next to the executable. Later
            // sources override earlier ones, so environment variables beat the environment file,
            // which beats appsettings.json, which beats user secrets.
            IConfigurationBuilder builder = new ConfigurationBuilder()
                .SetBasePath(env.ContentRootPath)
                .AddUserSecrets<Startup>()
                .SetBasePath(AppContext.BaseDirectory)
                .AddJsonFile("appsettings.json", optional: false, reloadOnChange: true)
                .AddJsonFile($"appsettings.{env.EnvironmentName}.json", optional: true)
                .AddEnvironmentVariables();

            // appsettings.json is required, so Build throws if it is missing, while the
            // environment-specific file is optional.
            var configuration = builder.Build();

            // This root path is set before the settings below are filled in.
            TariscopeSettings.Paths.Root = AppDomain.CurrentDomain.BaseDirectory;

            // Fill customer settings
            TariscopeSettings.Server.Environment = env.EnvironmentName;
            // Every value is copied once at this point, so a reload of appsettings.json later does
            // not change what is already stored in TariscopeSettings.
            TariscopeSettings.Connection.ConnectionString = configuration.GetConnectionString("DefaultConnection");
            // GetValue<T> returns the type's default for a missing key: false for the flags here,
            // and 0 for the numbers.
            TariscopeSettings.Server.KestrelLogger = configuration.GetValue<bool>(nameof(TariscopeSettings.Server.KestrelLogger));
            // The integer is cast straight to KestrelLogPeriod, so a missing key gives the enum
            // member whose value is 0.
            TariscopeSettings.Server.KestrelLoggerPeriod = (KestrelLogPeriod)configuration.GetValue<int>(nameof(TariscopeSettings.Server.KestrelLoggerPeriod));
            // A missing or zero value gives a validity of 0 days.
            TariscopeSettings.Server.ApiTokenDaysValid = configuration.GetValue<double>(nameof(TariscopeSettings.Server.ApiTokenDaysValid));
            // These two flags come from nested keys, which is why they use colon paths and not
            // nameof.
            TariscopeSettings.Server.StartupServices.Reporter = configuration.GetValue<bool>("Startup:Services:Reporter");
            TariscopeSettings.Server.StartupServices.Scheduler = configuration.GetValue<bool>("Startup:Services:Scheduler");
            TariscopeSettings.Logs.IsEnabledAuthorizationInfoLog = configuration.GetValue<bool>("SecurityLog:AuthInfo");
            TariscopeSettings.Logs.IsEnabledClearLogInfoLog = configuration.GetValue<bool>("SecurityLog:ClearLogInfo");

            // Moves the Personal Area settings from the common folder to the configuration path
            if (System.IO.File.Exists(System.IO.Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "pa_settings.json")))
            {
                // The file in the common folder is moved to the configured path. File.Move without
                // an overwrite flag throws if a file already exists at the destination, and
                // nothing in this method catches that.
                System.IO.File.Move(
                    System.IO.Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), "pa_settings.json"),
                    TariscopeSettings.Configurations.PersonalAreaConfigPath);
            }

            // If Load returns null, the else branch runs and PASettings.Instance keeps whatever
            // value it already had.
            var pa_config = Share.ConfigurationLoader.Load<PersonalAreaSettings>(TariscopeSettings.Configurations.PersonalAreaConfigPath);
            if (pa_config != null)
            {
                // The default route is calculated on the loaded object before it is published as
                // the shared instance.
                pa_config.CalculateDefaultRoute();
                // The instance is assigned first and then Decrypt is called through the
                // ConfigurationBase cast, so decryption acts on the same object that the rest of
                // the application reads.
                PASettings.Instance = pa_config;
                ((ConfigurationBase<PersonalAreaSettings>)PASettings.Instance).Decrypt();

                // Only the authentication mode is logged, not other settings values.
                Logger.Status("Personal Area settings loaded");
                Logger.Status($"Personal Area authentication mode: {PASettings.Instance.Authentication}");
            }
            else
            {
                // No file is written here, so the default configuration stays in memory only.
                Logger.Status("Personal Area settings not found, default configuration will be used");
            }

            return configuration;
        }

        /// <summary>
        /// Lists the databases on the server and, if none is named exactly "Tariscope", restores
        /// one from the backup file at TariscopeSettings.Paths.ClearDatabase into the configured
        /// MDF and LDF paths.
        /// </summary>
        public static IServiceCollection AttachDatabase(this IServiceCollection services)
        {
            // Any failure, such as an unreachable server or a failed restore, is logged and
            // swallowed, so startup carries on and later database calls fail in its place.
            try
            {
                // Holds the name of each database on the server, read from master..sysdatabases.
                List<string> dbs = new List<string>();

                // The builder parses the connection string and turns it back into text for both
                // connections, so an invalid string throws here and is caught below.
                SqlConnectionStringBuilder csb = new SqlConnectionStringBuilder(TariscopeSettings.Connection.ConnectionString);

                using (var con = new Microsoft.Data.SqlClient.SqlConnection(csb.ToString()))
                {
                    con.Open();
                    using (var cmd = MSSQL.NewQuery(con, "SELECT name FROM master..sysdatabases"))
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            dbs.Add(reader.GetString(0));
                        }
                    }
                }

                // List.Contains uses ordinal string equality, so a database named "tariscope"
                // would not match and a restore would be attempted.
                if (!dbs.Contains("Tariscope"))
                {
                    using (var con = new Microsoft.Data.SqlClient.SqlConnection(csb.ToString()))
                    {
                        con.Open();

                        string query;
                        // These must match the logical file names stored inside the backup,
                        // because MOVE relocates files by logical name.
                        string database_name = "Tariscope";
                        string ldf = $"Tariscope_log";

                        // The database and logical names are interpolated from the constants
                        // above, while the file paths go in as parameters. STATS = 10 makes SQL
                        // Server report progress in steps of 10 percent.
                        query = $"RESTORE DATABASE [{database_name}] FROM  DISK = @disk WITH  FILE = 1,  MOVE N'{database_name}' TO @mdf, MOVE N'{ldf}' TO @ldf,  STATS = 10";

                        using (var cmd = MSSQL.NewQuery(con, query, 0))
                        {
                            cmd.Parameters.AddWithValue("@disk", TariscopeSettings.Paths.ClearDatabase);
                            cmd.Parameters.AddWithValue("@mdf", TariscopeSettings.Paths.DatabaseMDF);
                            cmd.Parameters.AddWithValue("@ldf", TariscopeSettings.Paths.DatabaseLDF);
                            // The restore runs synchronously, so startup waits until it finishes.
                            cmd.ExecuteNonQuery();
                            Logger.Status("Tariscope database attached");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to attach database:");
                Logger.Exception(ex);
            }

            return services;
        }

        /// <summary>
        /// Upgrades the schema when the stored version number is lower than the latest one that
        /// TariscopeDbUpdate knows about.
        /// </summary>
        public static IServiceCollection UpgradeDatabase(this IServiceCollection services)
        {
            try
            {
                // InitCN must be called before GetVersion, GetLastVersion and Start.
                TariscopeDbUpdate dbUpdate = new TariscopeDbUpdate();

                using (var cn = TariscopeSettings.Connection.GetConnection())
                {
                    dbUpdate.InitCN(cn, TariscopeSettings.Connection.ConnectionString);
                    string dbVersion = dbUpdate.GetVersion();
                    string lastVersion = dbUpdate.GetLastVersion();

                    // Both versions have to parse as integers. For example, a database at "12"
                    // with a latest version of "15" is upgraded, "15" against "15" is left alone,
                    // and a value that is not a number skips the upgrade with no message.
                    if (int.TryParse(dbVersion, out int vdb) && int.TryParse(lastVersion, out int vlast) && vdb < vlast)
                    {
                        using (var cmd = MSSQL.NewQuery(cn, "SELECT USER_NAME() as un"))
                        using (var reader = cmd.ExecuteReader())
                        {
                            // The upgrade needs the connection's database user to be "dbo"; if it
                            // is not, the exception is caught below and logged, and the database
                            // stays at its old version.
                            if (reader.Read() && reader[0].ToString().CompareTo("dbo") != 0)
                            {
                                throw new Exception("You must be connected as 'dbo' to successful upgrade the database.");
                            }
                        }

                        // The reader is disposed before Start runs, so the connection has no open
                        // result set during the upgrade.
                        dbUpdate.Start();
                        Logger.Status($"Database upgraded from {vdb} to {vlast} version.");
                    }
                }
            }
            catch (Exception ex)
            {
                // The failure is logged and startup continues with the old schema.
                Logger.Error("Unable to update database:");
                Logger.Exception(ex);
            }

            return services;
        }

        /// <summary>
        /// Registers the EF Core context and ASP.NET Core Identity on the same context, so users
        /// and roles are stored in the Tariscope database.
        /// </summary>
        public static IServiceCollection AddDatabase(this IServiceCollection services)
        {
            // Both the context and its options are scoped, so each request gets its own context
            // instance.
            services.AddDbContext<TariscopeDatabaseContext>(x => x.UseSqlServer(TariscopeSettings.Connection.ConnectionString), ServiceLifetime.Scoped, ServiceLifetime.Scoped);
            services
                .AddIdentity<TariscopeUser, Microsoft.AspNetCore.Identity.IdentityRole>(x =>
                {
                    // The password policy needs only 6 characters, with at least 1 distinct
                    // character and no character-class rules.
                    x.Password.RequireDigit = false;
                    x.Password.RequireLowercase = false;
                    x.Password.RequireNonAlphanumeric = false;
                    x.Password.RequireUppercase = false;
                    x.Password.RequiredLength = 6;
                    x.Password.RequiredUniqueChars = 1;
                    // These lockout values are only the initial ones; UseDatabase later replaces
                    // them from the WebAdmin_Lockout settings rows.
                    x.Lockout.DefaultLockoutTimeSpan = TimeSpan.FromMinutes(5);
                    x.Lockout.MaxFailedAccessAttempts = 3;
                    x.Lockout.AllowedForNewUsers = true;
                    // Two accounts cannot share an email address.
                    x.User.RequireUniqueEmail = true;
                })
                .AddEntityFrameworkStores<TariscopeDatabaseContext>()
                .AddDefaultTokenProviders();

            return services;
        }

        /// <summary>
        /// Registers the application's managers in the DI container: singletons are shared by all
        /// requests for the process lifetime, and scoped ones are created once per request.
        /// </summary>
        public static IServiceCollection AddTariscopeServices(this IServiceCollection services)
        {
            // Singleton services
            services.AddSingleton<CallsTransferManager>();
            services.AddSingleton<ImportCallsManager>();
            services.AddSingleton<DatabaseBackupManager>();
            services.AddSingleton<ADManager>();
            services.AddSingleton<RechargeManager>();
            services.AddSingleton<GroupingManager>();
            services.AddSingleton<PredictionsManager>();
            services.AddSingleton<DictionaryManager>();
            services.AddSingleton<SystemVariablesManager>();
            services.AddSingleton<TariscopeTasksManager>();
            services.AddSingleton<SubscribersImportManager>();
            services.AddSingleton<TelephoneCodesImportManager>();
            services.AddSingleton<PaymentsImportManager>();
            services.AddSingleton<BrokenDNsImportManager>();
            services.AddSingleton<ServicePricesImportManager>();
            services.AddSingleton<ProviderRatesManager>();
            services.AddSingleton<RatePlanesManager>();
            services.AddSingleton<CurrencyRatesManager>();
            services.AddSingleton<CustomerServicesManager>();
            // SQLManager is a singleton, and UseLicense receives this same shared instance.
            services.AddSingleton<SQLManager>();
            services.AddSingleton<PaymentsManager>();
            services.AddSingleton<AccountsImportManager>();
            services.AddSingleton<MainServer>();
            services.AddSingleton<KestrelLauncher>();
            services.AddSingleton<ObserverServerManager>();

            // Scoped services
            services.AddScoped<UsersManager>();
            services.AddScoped<TariscopeViewsManager>();
            services.AddScoped<ProviderViewsManager>();
            services.AddScoped<TariscopeViewDataManager>();
            services.AddScoped<CategoriesManager>();
            services.AddScoped<AccountsSummaryManager>();
            services.AddScoped<ServiceRatesManager>();
            services.AddScoped<DatabaseArchiveManager>();
            services.AddScoped<TaxesManager>();
            // The full namespace fixes which ReportsManager type is registered.
            services.AddScoped<QuataRo.Tariscope.WebAdministration.Reporting.Managers.ReportsManager>();
            services.AddScoped<ReportingStoreDataManager>();
            services.AddScoped<LogReaderManager>();
            services.AddScoped<CustomerServicesBundlesManager>();
            services.AddScoped<TrafficCalcManager>();
            services.AddScoped<ADHelpManager>();
            services.AddScoped<IssueManager>();
            services.AddScoped<IssueTypeStoreDataManager>();
            services.AddScoped<IssueStoreDataManager>();
            services.AddScoped<IssueAllStoreDataManager>();
            services.AddScoped<TariscopeViewsCallsDetailsManager>();
            services.AddScoped<IssueChatManager>();
            services.AddScoped<CommunicationNodesManager>();
            services.AddScoped<SubscribersManager>();
            services.AddScoped<RestrictedSubscribersManager>();
            services.AddScoped<DevicesManager>();
            services.AddScoped<WidgetsManager>();
            services.AddScoped<NetflowManager>();
            services.AddScoped<DeviceWizardManager>();
            services.AddScoped<StepProcessor>();
            services.AddScoped<TelephoneCodesManager>();
            services.AddScoped<ProvidersManager>();
            services.AddScoped<DayTypesManager>();
            services.AddScoped<IPNetworkManager>();
            services.AddScoped<ImportFromFileManager>();
            services.AddScoped<ExportProviderManager>();
            services.AddScoped<ImportProviderManager>();
            services.AddScoped<FileDownloaderManager>();
            services.AddScoped<DamagedDaysManager>();
            services.AddScoped<GlobalNotificationsManager>();
            services.AddScoped<CallsManager>();
            services.AddScoped<WorkOrdersManager>();

            // API Scoped services
            services.AddScoped<ApiUsersManager>();
            services.AddScoped<AbonentUsersManager>();

            // Personal Area
            services.AddScoped<PhoneBookManager>();
            services.AddScoped<AbonentIssueManager>();
            services.AddScoped<AbonentsDirectoryManager>();
            services.AddScoped<PersonalAreaViewsManager>();
            services.AddScoped<PersonalAreaViewDataManager>();
            services.AddScoped<PersonalAreaPaymentsManager>();
            services.AddScoped<DayTypesServicesManager>();

            //Observers
            services.AddScoped<ObserverManager>();
            services.AddScoped<ObserversLastCallsManager>();
            services.AddScoped<ObserversActiveCallsManager>();
            services.AddScoped<ObserverLastCdrManager>();

            // Reports
            services.AddScoped<ConstantManager>();

            return services;
        }
        /// <summary>
        /// Registers the authorization and license filters as transient, so each resolution builds
        /// a new filter instance.
        /// </summary>
        public static IServiceCollection AddTariscopeFilters(this IServiceCollection services)
        {
            services.AddTransient<AccessMenuItems>();
            services.AddTransient<AccessView>();
            services.AddTransient<AccessIssue>();

            // License related filters
            services.AddTransient<LicenseOverflow>();
            services.AddTransient<LicenseNonTrial>();
            services.AddTransient<LicenseProviderOnly>();
            services.AddTransient<FraudService>();

            // API filters
            services.AddTransient<EmployeeOnlyFilter>();
            services.AddTransient<ManagementOnlyFilter>();

            return services;
        }

        /// <summary>
        /// Registers the background services; the host starts them in the order they are
        /// registered.
        /// </summary>
        public static IServiceCollection AddTariscopeHostedServices(this IServiceCollection services)
        {
            services.AddSingleton<IHostedService, TCXBackgroundWorkersHostedService>();
            services.AddSingleton<IHostedService, TCXIntegrationHostedService>();
            services.AddSingleton<IHostedService, ServicesCareHostedService>();

            return services;
        }

        /// <summary>
        /// Defines named policies. When RequireRole gets several roles, a user needs only one of
        /// them: a user in "db_onlyread" passes "admindbuser" but not "admindb".
        /// </summary>
        public static IServiceCollection ConfigureAuthorization(this IServiceCollection services)
        {
            services.AddAuthorization(options =>
            {
                options.AddPolicy("admindbuser", policy => policy.RequireRole("admin", "db_admin", "db_onlyread"));
                options.AddPolicy("admindb", policy => policy.RequireRole("admin", "db_admin"));
                options.AddPolicy("adminandcomp", policy => policy.RequireRole("admin", "canedit"));
                options.AddPolicy("adminandreport", policy => policy.RequireRole("admin", "reportmanager"));
                options.AddPolicy("adminandissue", policy => policy.RequireRole("admin", "issuemanager"));
                options.AddPolicy("adminandobservers", policy => policy.RequireRole("admin", "observermanager"));
                options.AddPolicy("adminanddashboard", policy => policy.RequireRole("admin", "dashboardowner"));
                options.AddPolicy("adminandai", policy => policy.RequireRole("admin", "aiaccess"));
                // "anyuser" does not include roles such as "reportmanager" or "issuemanager", so a
                // user who has only one of those roles fails this policy.
                options.AddPolicy("anyuser", policy => policy.RequireRole("admin", "onlyread", "canedit"));
            });

            return services;
        }

        #endregion

        #region IApplicationBuilder

        /// <summary>
        /// Adds HTTPS redirection only when both Startup:HttpsEnabled and Startup:HttpsRedirect are
        /// true, and adds HSTS only outside Development.
        /// </summary>
        public static IApplicationBuilder UseHttps(this IApplicationBuilder app, IWebHostEnvironment env, Microsoft.Extensions.Configuration.IConfiguration Configuration)
        {
            // Both keys must exist, because GetValue returns null for a missing key and the cast
            // to bool then throws.
            bool startup_https_enabled = (bool)Configuration.GetValue(typeof(bool), "Startup:HttpsEnabled");
            bool startup_https_redirect = (bool)Configuration.GetValue(typeof(bool), "Startup:HttpsRedirect");
            if (startup_https_enabled && startup_https_redirect)
            {
                app.UseHttpsRedirection();
                if (!env.IsDevelopment())
                {
                    app.UseHsts();
                }
            }
            return app;
        }

        /// <summary>
        /// Runs the database initializer, then applies lockout, temp-folder and instance-name
        /// values from the Settings table to the running application.
        /// </summary>
        public static IApplicationBuilder UseDatabase(this IApplicationBuilder app, TariscopeDatabaseContext db, Microsoft.Extensions.Options.IOptions<Microsoft.AspNetCore.Identity.IdentityOptions> identityOptions)
        {
            // The initializer runs before the Settings lookups below.
            TariscopeDatabaseInitializer.InitializeDatabase(app, db);

            // The WebAdmin_LockoutCount and WebAdmin_LockoutMinutes rows must exist, because Find
            // returns null for a missing key and reading Value would throw. Text that is not a
            // number falls back to 3.
            if (int.TryParse(db.Settings.Find("WebAdmin_LockoutCount").Value, out int lockoutCount))
                identityOptions.Value.Lockout.MaxFailedAccessAttempts = lockoutCount;
            else
                identityOptions.Value.Lockout.MaxFailedAccessAttempts = 3;

            // The value is read as minutes; for example, "10" gives a TimeSpan of 0:10:00. Text
            // that is not a number gives 3 minutes.
            if (int.TryParse(db.Settings.Find("WebAdmin_LockoutMinutes").Value, out int lockoutMinutes))
                identityOptions.Value.Lockout.DefaultLockoutTimeSpan = new TimeSpan(0, lockoutMinutes, 0);
            else
                identityOptions.Value.Lockout.DefaultLockoutTimeSpan = new TimeSpan(0, 3, 0);

            // If there is no temp-folder row, the system temp path is used and a new row is added
            // to the context.
            TariscopeDatabaseSettings db_temp_path = db.Settings.Find("WebAdmin_TempFolder");
            if (db_temp_path == null)
            {
                string temp_path = System.IO.Path.GetTempPath();
                // Add only tracks the new row, and this method never calls SaveChanges, so the row
                // is stored only if a later save on this context happens.
                db.Settings.Add(new()
                {
                    Key = "WebAdmin_TempFolder",
                    Description = "Folder to storage the temp files",
                    Value = temp_path
                });

                TempPathManager.ConfigureRootFolder(temp_path);
            }
            else
            {
                TempPathManager.ConfigureRootFolder(db_temp_path.Value);
            }

            // The instance name is optional; without the row,
            // TariscopeSettings.Server.InstanceName keeps its current value.
            TariscopeDatabaseSettings instance_name = db.Settings.Find("WebAdmin_InstanceName");
            if (instance_name != null)
            {
                TariscopeSettings.Server.InstanceName = instance_name.Value;
            }

            return app;
        }

        /// <summary>
        /// Adds the Kestrel logging middleware only when the flag loaded by
        /// LoadTariscopeConfiguration is true; its place in the pipeline depends on where this is
        /// called.
        /// </summary>
        public static IApplicationBuilder UseKestrelLogger(this IApplicationBuilder app)
        {
            if (TariscopeSettings.Server.KestrelLogger)
            {
                Logger.Status("Kestrel output log is enabled.");
                app.UseMiddleware<KestrelLoggerMiddleware>();
            }
            else
            {
                Logger.Status("Kestrel output log is disabled.");
            }

            return app;
        }

        /// <summary>
        /// Kept as a pipeline step so the startup chain does not change; it returns the builder
        /// untouched.
        /// </summary>
        public static IApplicationBuilder UseExcelPackage(this IApplicationBuilder app)
        {
            // EPPlus 4 (LGPL) has no licence context to set before an ExcelPackage is used.
            return app;
        }

        #endregion

        #region Kestrel

        /// <summary>
        /// Opens Kestrel endpoints on all IPv4 interfaces: one HTTP/2 main-server port from
        /// Startup:Grpc, the plain web ports listed in Startup:Http, and the TLS web ports listed
        /// in Startup:Https.
        /// </summary>
        public static void ConfigureKestrel(this KestrelServerOptions Options, IConfigurationRoot Configuration)
        {
            var startup_grpc = (string)Configuration.GetValue(typeof(string), "Startup:Grpc");
            var startup_http = (string)Configuration.GetValue(typeof(string), "Startup:Http");
            var startup_https = (string)Configuration.GetValue(typeof(string), "Startup:Https");
            var startup_https_cert = (string)Configuration.GetValue(typeof(string), "Startup:SSLCertificate");
            var startup_https_pass = (string)Configuration.GetValue(typeof(string), "Startup:SSLPassword");
            // Like the bool keys below, this int key must exist, because a missing key makes
            // GetValue return null and the cast throws.
            var startup_https_store = (int)Configuration.GetValue(typeof(int), "Startup:CertificateStore");
            var startup_https_location = (int)Configuration.GetValue(typeof(int), "Startup:StoreLocation");
            var startup_https_host = (string)Configuration.GetValue(typeof(string), "Startup:Host");
            var startup_ssl_load_file = (bool)Configuration.GetValue(typeof(bool), "Startup:LoadFromFile");
            var startup_https_enabled = (bool)Configuration.GetValue(typeof(bool), "Startup:HttpsEnabled");

            // The main-server port is opened only if Startup:Http is set and Startup:Grpc parses
            // as an integer; otherwise only a status line is logged.
            if (!string.IsNullOrWhiteSpace(startup_http) && int.TryParse(startup_grpc, out int grpcPort))
            {
                // With HTTPS enabled, the main port is opened only over TLS, so a certificate that
                // cannot be found leaves no main-server endpoint and logs no message.
                if (!string.IsNullOrEmpty(startup_https) && startup_https_enabled)
                {
                    X509Certificate2 cert = null;
                    // Startup:LoadFromFile chooses between a certificate file and a store lookup
                    // by host name.
                    if (startup_ssl_load_file)
                    {
                        // A certificate path that does not exist is skipped without any message,
                        // leaving cert null.
                        if (System.IO.File.Exists(startup_https_cert))
                        {
                            cert = LoadFromFile(startup_https_cert, startup_https_pass);
                        }
                    }
                    else
                    {
                        // Load SSL certificate from the certificate store
                        cert = LoadFromStore(
                            (StoreName)startup_https_store,
                            (StoreLocation)startup_https_location,
                            startup_https_host);
                    }

                    if(cert != null)
                    {
                        // HTTP/2 only, over TLS.
                        Options.Listen(IPAddress.Any, grpcPort, lo =>
                        {
                            lo.UseHttps(cert);
                            lo.Protocols = Microsoft.AspNetCore.Server.Kestrel.Core.HttpProtocols.Http2;

                            Logger.Status($"TS.MAIN server listening on https://{IPAddress.Any}:{grpcPort}");
                        });
                    }
                }
                else
                {
                    // With HTTPS disabled, the main port serves clear-text HTTP/2 with no HTTP/1
                    // fallback.
                    Options.Listen(IPAddress.Any, grpcPort, x =>
                    {
                        x.Protocols = Microsoft.AspNetCore.Server.Kestrel.Core.HttpProtocols.Http2;
                    });

                    Logger.Status($"Server listening on http://{IPAddress.Any}:{grpcPort}");
                }
            }
            else
            {
                Logger.Status("Unable to configure the Tariscope Main server");
            }

            if (!string.IsNullOrWhiteSpace(startup_http))
            {
                // Ports are comma separated, so "5000,5001" opens two endpoints, and an entry that
                // does not parse, such as "abc", is skipped.
                var http_ports = startup_http.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (var port_http in http_ports)
                {
                    if (int.TryParse(port_http, out int wwwPort))
                    {
                        // Each plain web port accepts both HTTP/1.1 and HTTP/2.
                        Options.Listen(IPAddress.Any, wwwPort, x =>
                        {
                            x.Protocols = Microsoft.AspNetCore.Server.Kestrel.Core.HttpProtocols.Http1AndHttp2;
                        });

                        Logger.Status($"Web interface listening on http://{IPAddress.Any}:{wwwPort}");
                    }
                }
            }

            // HTTPS web ports are opened only when Startup:Https is set and Startup:HttpsEnabled
            // is true.
            if (!string.IsNullOrWhiteSpace(startup_https) && startup_https_enabled)
            {
                var https_ports = startup_https.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (var port_tmp in https_ports)
                {
                    if (int.TryParse(port_tmp, out int port))
                    {
                        // The certificate is loaded again for each port, so a port is skipped when
                        // its load fails.
                        X509Certificate2 cert = null;
                        if (startup_ssl_load_file)
                        {
                            if (System.IO.File.Exists(startup_https_cert))
                            {
                                cert = LoadFromFile(startup_https_cert, startup_https_pass);
                            }
                        }
                        else
                        {
                            // Load SSL certificate from the certificate store
                            cert = LoadFromStore(
                                (StoreName)startup_https_store,
                                (StoreLocation)startup_https_location,
                                startup_https_host);
                        }

                        if (cert != null)
                        {
                            Options.Listen(IPAddress.Any, port, lo =>
                            {
                                lo.UseHttps(cert);
                                // TLS web ports accept only HTTP/1.1.
                                lo.Protocols = Microsoft.AspNetCore.Server.Kestrel.Core.HttpProtocols.Http1;

                                Logger.Status($"Web interface listening on https://{IPAddress.Any}:{port}");
                            });
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads a certificate file with its private key kept in the machine key store and marked
        /// exportable. It returns null when the file cannot be read as a certificate.
        /// </summary>
        private static X509Certificate2 LoadFromFile(string FilePath, string Password)
        {
            X509Certificate2 cert = null;

            // A blank password is treated as no password, and the empty string is passed to the
            // constructor.
            if (string.IsNullOrWhiteSpace(Password))
            {
                try
                {
                    cert = new X509Certificate2(FilePath, string.Empty, X509KeyStorageFlags.MachineKeySet | X509KeyStorageFlags.Exportable);
                }
                catch (System.Security.Cryptography.CryptographicException e)
                {
                    // Only cryptographic errors are caught in this branch; other exceptions, such
                    // as an unreadable file, go to the caller.
                    Logger.Status("Load certificate issue: " + e.Message);
                }
            }
            else
            {
                try
                {
                    cert = new X509Certificate2(FilePath, Password, X509KeyStorageFlags.MachineKeySet | X509KeyStorageFlags.Exportable);
                }
                catch (System.Security.Cryptography.CryptographicException)
                {
                    // A wrong password is retried once with no password. Because that call takes
                    // the blank-password branch, the recursion is never more than one level deep;
                    // for example, an unprotected file with a password set in configuration still
                    // loads.
                    cert = LoadFromFile(FilePath, string.Empty);
                }
                catch(Exception e)
                {
                    // Any other error is logged, and the method returns null.
                    Logger.Status("Load certificate issue: " + e.Message);
                }
            }

            return cert;
        }

        /// <summary>
        /// Finds a certificate by subject name in the given store and location, opened read-only,
        /// and returns null if nothing matches.
        /// </summary>
        private static X509Certificate2 LoadFromStore(StoreName name, StoreLocation location, string cn)
        {
            X509Certificate2 cert = null;

            using (X509Store store = new X509Store(name, location))
            {
                // Load SSL certificate from the store
                store.Open(OpenFlags.ReadOnly);
                // FindBySubjectName matches any certificate whose subject contains the given text,
                // and validOnly set to false also returns expired or untrusted certificates.
                X509Certificate2Collection certificates = store.Certificates.Find(X509FindType.FindBySubjectName, cn, false);

                if (certificates.Count > 0)
                {
                    // When several match, the first one in the collection is used.
                    cert = certificates[0];
                }
            }
            return cert;
        }

        #endregion
    }
}
