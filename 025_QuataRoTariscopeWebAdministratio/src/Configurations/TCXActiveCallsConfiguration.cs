/*
 * Active-calls widget settings with a DeviceID and a ViewType, both left at 0 by default.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class TCXActiveCallsConfiguration : IConfiguration
    {
        public int DeviceID { get; set; }

        public int ViewType { get; set; }        
    }
}
