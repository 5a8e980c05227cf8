/*
 * Observer-status widget settings; the constructor sets WarningThreshold to 30 and TimeFormat to
 * 1.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class ObserversStatusWidgetConfiguration : IConfiguration
    {
        public int WarningThreshold { get; set; }

        public int TimeFormat { get; set; }

        public ObserversStatusWidgetConfiguration()
        {
            this.WarningThreshold = 30;
            this.TimeFormat = 1;
        }
    }
}
