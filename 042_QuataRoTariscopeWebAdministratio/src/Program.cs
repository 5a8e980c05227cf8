/*
 * Hosts a single Windows service whose component type and optional name come from the command-line
 * arguments, and ends the process at once on any unhandled exception.
 */
namespace QuataRo.Tariscope.WebAdministration.Kestrel
{
    using System;
    using System.ServiceProcess;

    internal static class Program
    {
        private static void Main(string[] args)
        {
            // With no type argument there is nothing to supervise, so the process is terminated
            // immediately.
            if (args.Length == 0)
            {
                Environment.FailFast("Tariscope Kestrel Launcher error: no arguments specified to run the component");
            }
            AppDomain.CurrentDomain.UnhandledException += CurrentDomainUnhandledException;
            // args[0] selects the component type, and a missing second argument becomes an empty
            // name.
            var tariscopeKestrelService = new TariscopeKestrel(args[0], args.Length > 1 ? args[1] : string.Empty);
            ServiceBase.Run(new ServiceBase[] { tariscopeKestrelService });
        }

        private static void CurrentDomainUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Environment.FailFast("Tariscope Kestrel Launcher unhandled exception: ", e.ExceptionObject as Exception);
        }
    }
}
