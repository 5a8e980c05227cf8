/*
 * Currency-rate widget settings; the constructor sets TargetId to 3, Digits to 2 and DisplayType
 * to 1, and IsInvert stays false.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class CurrencyRateConfigurations : IConfiguration
    {
        public int TargetId { get; set; }

        public bool IsInvert { get; set; }

        public int DisplayType { get; set; }

        public int Digits { get; set; }

        public CurrencyRateConfigurations()
        {
            this.TargetId = 3;
            this.Digits = 2;
            this.DisplayType = 1;
        }
    }
}
