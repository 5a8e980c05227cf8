/*
 * Starts one of several background services inside a small web host, choosing which one from the
 * "type" configuration value. Main reads appsettings.json, an optional production file and the
 * command-line arguments. It stores the main server URL and the service type in static properties,
 * sets up the log file for that type, then runs the host. Startup reads Program.ServiceType to
 * register the matching hosted service, so that static must be set before the host is built. The
 * only endpoint is a GET on the root that names the running service.
 */
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.AI.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Runtime.InteropServices;

namespace QuataRo.Tariscope.WebAdministration.AI
{
    public class Program
    {
        /// <summary>
        /// Tariscope main host URL
        /// </summary>
        public static string MainUrl { get; private set; }

        /// <summary>
        /// Tariscope AI service type
        /// </summary>
        internal static AIServiceType ServiceType { get; private set; }

        public static void Main(string[] args)
        {
            // Later sources override earlier ones, so command-line arguments win over both JSON
            // files; the production file may be absent, while appsettings.json is required.
            var TariscopeConfig = new ConfigurationBuilder()
                .AddJsonFile("appsettings.json")
                .AddJsonFile("appsettings.Production.json", true)
                .AddCommandLine(args)
                .Build();

            MainUrl = TariscopeConfig["Main"];

            // The Engine type leaves Main at once, before any logging or host start.
            if (int.TryParse(TariscopeConfig["type"], out var ValueOfType) &&
                ValueOfType == (int)AIServiceType.Engine)
                return;

            // When TryParse fails, ValueOfType is 0, and that value is cast here.
            ServiceType = (AIServiceType)ValueOfType;
            string LogFileName;
            switch (ServiceType)
            {
                case AIServiceType.Forecasting:
                    LogFileName = TariscopeSettings.Logs.ForecastingLogFile;
                    break;
                case AIServiceType.Watchdog:
                    LogFileName = TariscopeSettings.Logs.WatchdogLogFile;
                    break;
                // Guardian and any other value share the Guardian log file.
                default:
                    LogFileName = TariscopeSettings.Logs.GuardianLogFile;
                    break;
            }

            // Configured before the status lines and the exception handler below, which both write
            // through the logger.
            Logger.Configure(TariscopeSettings.Logs.LogPath, LogFileName, LogLevels.Debug);
            Logger.Status(new string('=', 25));
            Logger.Status(new string('=', 25));
            Logger.Status($"Tariscope {ServiceType} is started");
            Logger.Status($"OS: " + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? "Windows" : "Linux"));
            Logger.Status($"OS user: " + Environment.UserDomainName + "\\" + Environment.UserName);
            Logger.Status($"Main server: " + MainUrl);

            // Registered only after the logger is configured, so the handler can write to it.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

            CreateHostBuilder(args).Build().Run();
        }

        public static IHostBuilder CreateHostBuilder(string[] args) =>
            Host.CreateDefaultBuilder(args)
                .ConfigureWebHostDefaults(webBuilder => { webBuilder.UseStartup<Startup>(); });

        /// <summary>
        /// Exit
        /// </summary>
        /// <param name="ExitMessage">Exit message</param>
        public static void Exit(string ExitMessage)
        {
            Logger.Error(ExitMessage);
            // FailFast ends the process immediately, so the message is logged first.
            Environment.FailFast(ExitMessage);
        }

        /// <summary>
        /// Unhandled exception
        /// </summary>
        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // A thrown object that is not an Exception reaches the logger as null through the as
            // cast.
            Logger.Exception(e.ExceptionObject as Exception);
        }
    }

    public class Startup
    {
        public void ConfigureServices(IServiceCollection services)
        {
            // Types other than these three register no hosted service, leaving only the web
            // endpoint running.
            switch (Program.ServiceType)
            {
                case AIServiceType.Forecasting:
                    services.AddSingleton<Microsoft.Extensions.Hosting.IHostedService, ForecastingService>();
                    break;
                case AIServiceType.Watchdog:
                    services.AddSingleton<Microsoft.Extensions.Hosting.IHostedService, WatchdogService>();
                    break;
                case AIServiceType.Guardian:
                    services.AddSingleton<Microsoft.Extensions.Hosting.IHostedService, GuardianService>();
                    break;
            }
        }

        public void Configure(IApplicationBuilder app, IWebHostEnvironment env)
        {
            app.UseRouting();

            app.UseEndpoints(endpoints =>
            {
                // The response text reflects the static ServiceType set in Main.
                endpoints.MapGet("/", async context =>
                {
                    await context.Response.WriteAsync($"Tariscope {Program.ServiceType} microservice.");
                });
            });
        }
    }
}
