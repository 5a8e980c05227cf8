/*
 * Builds configuration from appsettings.json, an optional production file and the command line,
 * and stores the main server address in MainUrl. It then sets up logging, writes a startup banner
 * and runs a web host whose Startup registers the reporter background service. MainUrl must be set
 * before the host runs, because ReporterService reads it when it opens its gRPC channel.
 */
using Microsoft.AspNetCore.Hosting;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using Microsoft.AspNetCore.Server.Kestrel.Core;

namespace QuataRo.Tariscope.WebAdministration.Reporter
{
    public class Program
    {
        public static string MainUrl { get; private set; }

        public static void Main(string[] args)
        {

            // Later sources override earlier ones, so a command-line Main value wins over both
            // JSON files. The production file is optional; the base file is required.
            var config = new ConfigurationBuilder()
                .AddJsonFile("appsettings.json")
                .AddJsonFile("appsettings.Production.json", true)
                .AddCommandLine(args)
                .Build();

            // Null if no source defines the Main key.
            MainUrl = config["Main"];

            // Configured before the first Logger call so the banner lines reach the reporter log
            // file.
            Logger.Configure(TariscopeSettings.Logs.LogPath, TariscopeSettings.Logs.ReporterLogFile, LogLevels.All);

            Logger.Status(new string('=', 25));
            Logger.Status(new string('=', 25));
            Logger.Status("Tariscope Reporter is started");
            Logger.Status("OS: " + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? "Windows" : "Linux"));
            Logger.Status("OS user: " + Environment.UserDomainName + "\\" + Environment.UserName);
            Logger.Status("Main server: " + MainUrl);

            // The handler only logs; it does not keep the process from terminating.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
            // Blocks until the host shuts down.
            CreateHostBuilder(args).Build().Run();
            
        }

        public static IHostBuilder CreateHostBuilder(string[] args) =>
            Host.CreateDefaultBuilder(args)
                .ConfigureWebHostDefaults(webBuilder =>
                {
                    webBuilder.UseStartup<Startup>();
                });

        /// <summary>
        /// Exits programm with fail message with log
        /// </summary>
        public static void Exit(string ExitMessage)
        {
            Logger.Error(ExitMessage);
            // FailFast ends the process at once, skipping finally blocks and hosted-service
            // StopAsync, which is why the message is logged first.
            Environment.FailFast(ExitMessage);
        }

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Logger.Exception(e.ExceptionObject as Exception);
        }
    }
}
