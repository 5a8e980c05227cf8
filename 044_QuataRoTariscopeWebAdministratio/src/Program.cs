/*
 * Starts the observer process. It builds configuration from the JSON settings files, with
 * command-line arguments added last so they override them, and reads the main server URL and the
 * profile name. Without a profile it returns quietly. With one, it sets up logging for that
 * profile, logs the environment, routes unhandled exceptions to the log and runs the web host.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.AspNetCore.Hosting;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Hosting;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Observer
{
    public class Program
    {
        public static string ProfileName { get; private set; }
        public static string InstanceName => "Observer." + ProfileName;
        public static string MainUrl { get; private set; }

        public static void Main(string[] args)
        {
            var config = new ConfigurationBuilder()
                .AddJsonFile("appsettings.json")
                .AddJsonFile("appsettings.Production.json", true)
                .AddCommandLine(args)
                .Build();

            MainUrl = config["Main"];
            // Underscores become spaces, so "--name=Branch_1" yields "Branch 1".
            ProfileName = config["name"]?.Replace("_", " "); // Extract profile name from command line arguments

            // No profile means nothing is logged and the host never starts.
            if (string.IsNullOrWhiteSpace(ProfileName))
            {
                return;
            }

            Logger.Configure(TariscopeSettings.Logs.ObserversLogPath, ProfileName, LogLevels.All);
            Logger.Status(new string('=', 25));
            Logger.Status(new string('=', 25));
            Logger.Status("Tariscope observer is started with profile name - " + ProfileName);
            Logger.Status("OS: " + (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? "Windows" : "Linux"));
            Logger.Status("OS user: " + Environment.UserDomainName + "\\" + Environment.UserName);
            Logger.Status("Main server: " + MainUrl);
            // Exceptions thrown before this line are not caught by this handler.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

            CreateHostBuilder(args).Build().Run();
        }

        public static IHostBuilder CreateHostBuilder(string[] args)
        {
            return Host.CreateDefaultBuilder(args).ConfigureWebHostDefaults(webBuilder => { webBuilder.UseStartup<Startup>(); });
        }

        public static void Exit(string ExitMessage)
        {
            Logger.Error(ExitMessage);
            // FailFast ends the process at once, skipping finally blocks and host shutdown.
            Environment.FailFast(ExitMessage);
        }

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // A thrown non-Exception object reaches the logger as null through the as-cast.
            Logger.Exception(e.ExceptionObject as Exception);
        }
    }
}
