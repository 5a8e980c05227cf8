/*
 * Carries the settings of one rate: value and currency, duration rounding, free and subtracted
 * seconds, cost rounding, connection costs, minimums, factors, stage flags and an optional record
 * date.
 */
using System;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class RateSettingsFullData
    {
        public int RateSettingsID;
        public bool UseAccounts;
        public string AccountDescription;
        public string TarifName;
        public bool DNs;
        public decimal RateValue;
        public int CurrencyID;
        public int RoundToSeconds;
        public bool RoundDurationDown;

        public int FreeSeconds;
        public int SubstractSeconds;
        public int RoundCostTo;
        public bool RoundCostDown;
        public decimal ConnectionCostBefore;
        public decimal ConnectionCostAfter;

        public decimal ConnectionCostBound;
        public int MinimalDuration;
        public decimal MinimumCost;

        public decimal? RateFactor;

        public decimal MinimumCostFactor;
        public bool ExistStages;
        public bool SingleCallStages;

        public DateTime? RecDate;

        /// <summary>
        /// Falls back to TarifName when AccountDescription is null, empty or only whitespace; for
        /// example "  " yields TarifName, which itself may be null.
        /// </summary>
        public string GetAccountDescription()
        {
            if (!String.IsNullOrWhiteSpace(AccountDescription))
                return AccountDescription;

            return TarifName;
        }
    }
}
