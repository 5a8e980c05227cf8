/*
 * Clock widget settings; the empty constructor leaves ViewType and TimeFormat at 0 and ShowSeconds
 * false.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class CurrentTimeConfiguration : IConfiguration
    {
        public int ViewType { get; set; }

        public int TimeFormat { get; set; }

        public bool ShowSeconds { get; set; }
        
        public CurrentTimeConfiguration()
        { 
        }
    }
}
