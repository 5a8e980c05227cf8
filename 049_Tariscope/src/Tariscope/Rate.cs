/*
 * Immutable exchange rate: from its start date, an amount in CurrencyID times Rate1 gives the
 * amount in ToCurrencyID. CurrencyRatesCache keeps a list of these and applies the newest one
 * dated on or before a flow date whose target is the main currency.
 */
using System;

namespace Tariscope
{
    public class Rate
    {
        #region [ Private Fields ] --------------------
        DateTime recDate;
        int currencyID;
        decimal rate;
        int toCurrencyID;
        #endregion
        #region [ Get&Set ]
        /// <summary>
        /// дата начала действия курса
        /// </summary>
        public DateTime RecDate
        {
            get { return recDate; }
        }
        /// <summary>
        /// валюта
        /// </summary>
        public int CurrencyID
        {
            get { return currencyID; }
        }
        /// <summary>
        /// курс
        /// </summary>
        public decimal Rate1
        {
            get { return rate; }
        }
        /// <summary>
        /// в какую валюту
        /// </summary>
        public int ToCurrencyID
        {
            get { return toCurrencyID; }
        }
        #endregion

        /// <summary>
        /// Values are stored as given, with no check of date or sign.
        /// </summary>
        public Rate(DateTime rateDate, int currID, decimal currRate, int toCurrID)
        {
            recDate = rateDate;
            currencyID = currID;
            rate = currRate;
            toCurrencyID = toCurrID;
        }
    }
}
