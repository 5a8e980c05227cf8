/*
 * Exits at once when there are no arguments; otherwise the first argument selects a profile,
 * logging is configured and echoed to the console, and the templates folder is created if needed.
 * The debug and log-processor profiles run the collector in the console, while any other profile
 * is handed to the service control manager.
 */
using System.ServiceProcess;
using System.IO;
using System.Threading;
using System;
using FlowCollector;

static class Program
{
    static void Main(string[] args)
    {
        string ProfileName = ServiceInfo.ProfileDefault;
        AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

        if (args.Length == 0)
        {
            return;
        }

        ProfileName = args[0];

        Logger.Configure(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ServiceInfo.ConfigLocation), ProfileName, LogLevels.Debug);

        Logger.Instance.EventAdded += Instance_EventAdded;

        PathHelpers.EnsurePathExists(FlowReader.TemplatesConfigurationPath);

        if (ProfileName == ServiceInfo.ProfileDebug || ProfileName == ServiceInfo.ProfileLogProcessor)
        {
            // The real profile comes from the second argument, which must exist.
            ProfileName = args[1];

            tsCollector svc = new tsCollector(ProfileName);

            svc.Start();

            while (!svc.FlowsStorageInstance.IsCollectorTerminated)
            {
                // Polls every 10 ms until the collector's stop path sets the flag.
                Thread.Sleep(10);
            }

            svc.Stop();

            return;
        }
        else
        {
            Logger.Status("Starting service");
        }

        ServiceBase[] ServiceToRun = new ServiceBase[] { new tsCollector(ProfileName) };
        ServiceBase.Run(ServiceToRun);
    }

    static void Instance_EventAdded(LogLevels LogLevel, string EventText)
    {
        Console.WriteLine(EventText);
    }

    static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
    {
        // Only logs the exception, which does not prevent the process from terminating.
        Logger.Exception(((Exception)e.ExceptionObject));
    }
}
