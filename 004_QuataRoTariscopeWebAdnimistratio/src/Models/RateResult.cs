/*
 * Holds a call's computed cost and tariff value; the second cost, the rate settings ID and both
 * provider IDs may be null.
 */
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// بدست آوردن تعرفه تماس
    /// </summary>
    internal class RateResult
    {
        internal decimal Cost;
        internal decimal? Cost2;
        internal decimal TarifValue;
        internal int? RateSettingsID;
        internal int? ProviderID;
        internal int? ProviderID2;
    }
}
