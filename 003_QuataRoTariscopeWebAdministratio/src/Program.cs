/*
 * Reads settings from appsettings.json, an optional appsettings.Production.json and the
 * command-line arguments, then keeps the main server address and an exchange URL override. It
 * configures the log and writes a startup banner, and routes unhandled exceptions to the log. Only
 * after that does it build and run the ASP.NET Core host, whose Startup registers the scheduler
 * service.
 */
using System;
using Microsoft.AspNetCore.Hosting;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Runtime.InteropServices;

namespace QuataRo.Tariscope.WebAdministration.Scheduler
{
    public class Program
    {
        public static string MainUrl { get; private set; }

         public static void Main(string[] args)
        {
            // Later sources override earlier ones, so a command-line value beats the production
            // file, which beats the base file. The base file is required and the production file
            // is optional (the true argument).
            IConfiguration _options = new ConfigurationBuilder()
            .AddJsonFile("appsettings.json")
            .AddJsonFile("appsettings.Production.json", true)
            .AddCommandLine(args)
            .Build();

            // The configuration indexer returns null when the "Main" key is absent, so MainUrl and
            // the banner line can be empty.
            MainUrl = _options["Main"];
            // The NBU exchange-rate address of the currency update jobs comes from the settings.
            QuataRo.Tariscope.WebAdministrator.Exchange.NBU.NBU_EXCHANGE_URL = _options["NBU:ExchangeUrl"] ?? QuataRo.Tariscope.WebAdministrator.Exchange.NBU.NBU_EXCHANGE_URL;

            // Logging must be configured before the first Status call. Its path and file come from
            // TariscopeSettings, not from the configuration built above.
            Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.SchedulerLogFile, LogLevels.All);
            Logger.Status(new string('=', 25));
            Logger.Status(new string('=', 25));
            Logger.Status("Tariscope Scheduler is started");
            Logger.Status("OS: "+(RuntimeInformation.IsOSPlatform(OSPlatform.Windows)?"Windows": "Linux"));
            Logger.Status("OS user: " + Environment.UserDomainName + "\\" + Environment.UserName);
            Logger.Status("Main server: " + MainUrl);

            // The handler only logs. The runtime still terminates the process after an unhandled
            // exception.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
            
            // Run blocks until the host shuts down.
            CreateHostBuilder(args).Build().Run();
        }

        public static IHostBuilder CreateHostBuilder(string[] args) =>
            Host.CreateDefaultBuilder(args)
                .ConfigureWebHostDefaults(webBuilder =>
                {
                    webBuilder.UseStartup<Startup>();
                });

        
        /// <summary>
        /// Writes the message to the error log and then ends the process at once. FailFast skips
        /// finally blocks and any orderly host shutdown.
        /// </summary>
        public static void Exit(string ExitMessage)
        {
            Logger.Error(ExitMessage);
            Environment.FailFast(ExitMessage);
        }

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Logger.Exception(e.ExceptionObject as Exception);
        }
    }
}
