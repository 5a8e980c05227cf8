/*
 * Holds one currency rate: its ID, record date and value, and the IDs and names of the currencies
 * involved. One constructor fills in empty defaults, and the other takes every field in order.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class RateModel
    {
        /// <summary>
        /// Rate id
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Rec date of rate
        /// </summary>
        public DateTime RecDate { get; set; }

        /// <summary>
        /// Rate
        /// </summary>
        public decimal Rate { get; set; }

        /// <summary>
        /// Currency ID
        /// </summary>
        public int CurrencyRateModelID { get; set; }

        /// <summary>
        /// Currency name
        /// </summary>
        public string ToCurrencyRateModelName { get; set; }

        /// <summary>
        /// Currency ID
        /// </summary>
        public int ToCurrencyRateModelID { get; set; }

        /// <summary>
        /// Currency short name
        /// </summary>
        public string CurrencyRateName { get; set; }

        /// <summary>
        /// Sets a MinValue date, zero for the rate and IDs, and empty names, so no property is null
        /// after construction.
        /// </summary>
        public RateModel()
        {
            ID = 0;
            RecDate = DateTime.MinValue;
            Rate = 0m;
            CurrencyRateModelID = 0;
            ToCurrencyRateModelName = string.Empty;
            ToCurrencyRateModelID = 0;
            CurrencyRateName = "";
        }

        /// <summary>
        /// Assigns each argument as given, with no checks, so null names stay null. The parameter
        /// order puts the target currency name before its ID, so callers must pass them in that
        /// order.
        /// </summary>
        public RateModel(int ID, DateTime RecDate, decimal Rate, int CurrencyRateModelID, string ToCurrencyRateModelName, int ToCurrencyRateModelID, string CurrencyRateName)
        {
            this.ID = ID;
            this.RecDate = RecDate;
            this.Rate = Rate;
            this.CurrencyRateModelID = CurrencyRateModelID;
            this.ToCurrencyRateModelName = ToCurrencyRateModelName;
            this.ToCurrencyRateModelID = ToCurrencyRateModelID;
            this.CurrencyRateName = CurrencyRateName;
        }
    }
}
