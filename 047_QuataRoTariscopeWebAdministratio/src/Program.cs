/*
 * Process entry point that sets up file logging, logs a version banner, and then starts the web
 * host only if a platform gate passes. Windows always passes. Linux passes only when the process
 * runs as root and four external tools answer shell probes run through Unix.Bash. Any other OS
 * never starts. CreateHostBuilder then builds a generic host whose Kestrel options come from
 * appsettings.json plus an optional production overlay, with Startup supplying the services and
 * the request pipeline.
 */
using Microsoft.AspNetCore.Hosting;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Hosting;
using QuataRo.Tariscope.WebAdministration.Helpers;
using System;
using System.Runtime.InteropServices;
using Unix = QuataRo.Tariscope.WebAdministration.Share.Unix;
using Settings = QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration
{
    public class Program
    {
        public static void Main()
        {
            // Subscribed before any other work so that exceptions escaping later startup steps
            // still get logged.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
            Logger.Configure(Settings.TariscopeSettings.Logs.LogPath, Settings.TariscopeSettings.Logs.MainLogFile, Settings.TariscopeSettings.Logs.MinLogLevel);
            Logger.Status(new string('=', 25));
            Logger.Status(new string('=', 25));
            Logger.Status("Tariscope version: " + Settings.CurrentVersion.Version + ", build date: " + Settings.CurrentVersion.Release);

            bool startApplication;
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                startApplication = true;
            }
            else if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                // Both the root check and the dependency check always run, so one start attempt
                // logs every problem instead of stopping at the first.
                bool checkRoot = IsRoot();
                if (!checkRoot)
                {
                    Logger.Status("On Linux, Tariscope must be run as root. Current user: " + Unix.Bash("whoami"));
                }
                bool checkRequirements = CheckRequirements();
                if (!checkRequirements)
                {
                    Logger.Status("One of the dependencies is not installed, install the missing dependencies and start again");
                }
                startApplication = checkRoot && checkRequirements;
            }
            else
            {
                startApplication = false;
                Logger.Status("Unsupported OS platform. Only Linux and Windows are supported.");
            }

            if (startApplication)
            {
                CreateHostBuilder().Build().Run();
            }
        }
        static IHostBuilder CreateHostBuilder()
        {
            // This configuration is used only for Kestrel; Startup loads its own through the
            // hosting environment. A missing production file is ignored, while a missing
            // appsettings.json makes Build throw.
            IConfigurationRoot Configuration = new ConfigurationBuilder()
                .AddJsonFile("appsettings.json")
                .AddJsonFile("appsettings.Production.json", optional: true)
                .Build();

            return Host.CreateDefaultBuilder()
                .ConfigureWebHostDefaults(o =>
                {
                    o.UseKestrel(ko => StartupExtensions.ConfigureKestrel(ko, Configuration));
                    o.UseIIS();
                    o.UseStartup<Startup>();
                });
        }
        static bool IsRoot()
        {
            // id -u prints the numeric user id followed by a newline; with \n and \r stripped, the
            // text equals "0" exactly when running as root.
            return Unix.Bash("id -u").Replace("\n", "").Replace("\r", "") == "0";
        }
        static bool CheckRequirements()
        {
            Logger.Status("Check dependencies:");
            // Each probe passes only if a marker substring appears in the command's output, so a
            // tool that is absent and prints nothing counts as Fail.
            bool checkCpuid = Unix.Bash("cpuid -v").Contains("version");
            Logger.Status("cpuid: " + (checkCpuid ? "OK" : "Fail"));
            bool checkInix = Unix.Bash("inxi -C | grep 'CPU' | head -1").Contains("CPU");
            Logger.Status("inxi: " + (checkInix ? "OK" : "Fail"));
            bool checkLibGdiPlus = Unix.Bash("dpkg -s libgdiplus | grep 'Status'").Contains("install ok installed");
            Logger.Status("libgdiplus: " + (checkLibGdiPlus ? "OK" : "Fail"));
            bool checkWkHtmlToPdf = Unix.Bash("wkhtmltopdf -h | grep 'version' | head -1").Contains("version");
            Logger.Status("wkhtmltopdf: " + (checkWkHtmlToPdf ? "OK" : "Fail"));
            return checkCpuid && checkInix && checkLibGdiPlus && checkWkHtmlToPdf;
        }
        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // The as cast yields null when the thrown object is not an Exception, so the logger
            // can receive null.
            Logger.Exception(e.ExceptionObject as Exception);
        }
    }
}
