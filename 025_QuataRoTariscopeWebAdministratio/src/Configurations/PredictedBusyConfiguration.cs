/*
 * Predicted-busy widget settings with a single PBXID, which the constructor sets to -1 instead of
 * the int default 0.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class PredictedBusyConfiguration : IConfiguration
    {
        public int PBXID { get; set; }

        public PredictedBusyConfiguration()
        {
            this.PBXID = -1;
        }
    }
}
