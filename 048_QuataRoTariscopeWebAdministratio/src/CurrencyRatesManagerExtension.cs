/*
 * Reads the current rate of a currency model, taken as the rate with the latest record date.
 */
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Data;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class CurrencyRatesManagerExtension
    {
        public static string GetCurrentRate(this CurrencyRateModel currencyRateModel)
        {
            decimal rate = currencyRateModel.GetCurrentRateDecimal();

            // A zero rate, whether from an empty list or a stored zero, comes back as an empty
            // string.
            if (rate != 0)
            {
                return rate.ToString();
            }

            return string.Empty;
        }

        public static decimal GetCurrentRateDecimal(this CurrencyRateModel currencyRateModel)
        {
            if (currencyRateModel.Rates.Count() == 0)
            {
                return 0m;
            }

            // When several rates share the latest date, the first matching rate in list order is
            // taken.
            return currencyRateModel.Rates.Where(item => item.RecDate == currencyRateModel.Rates.Max(x => x.RecDate)).Select(item => item.Rate).FirstOrDefault();
        }
    }
}
