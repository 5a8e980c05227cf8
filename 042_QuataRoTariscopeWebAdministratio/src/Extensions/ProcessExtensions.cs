/*
 * Reads another process's full command line by querying WMI's Win32_Process class for the row with
 * a matching ProcessId, so callers can tell apart processes that share an executable name.
 */
namespace QuataRo.Tariscope.WebAdministration.Kestrel.Extensions
{
    using System.Linq;
    using System.Management;

    internal static class ProcessExtensions
    {
        internal static string GetCommandLine(this System.Diagnostics.Process process)
        {
            using (var searcher = new ManagementObjectSearcher($"SELECT CommandLine FROM Win32_Process WHERE ProcessId = {process.Id}"))
            using (var objects = searcher.Get())
            {
                return objects.Cast<ManagementBaseObject>().SingleOrDefault()?["CommandLine"]?.ToString();
            }
        }
    }
}
