/*
 * Settings holding a SQL text that defaults to select 1 and an output format string that defaults
 * to {0}.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class DatabaseRequestConfiguration : IConfiguration
    {
        public string Request { get; set; } = "select 1";
        public string OutputStrFormat { get; set; } = "{0}";
    }
}
