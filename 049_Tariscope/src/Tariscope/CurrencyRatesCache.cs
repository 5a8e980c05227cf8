/*
 * Keeps a list of exchange rates, loaded from a stored procedure or added one by one, and converts
 * amounts into the main currency. The main currency is 1 unless changed. ConvertToMainCurrency
 * uses the newest rate dated on or before the flow date that goes directly from the given currency
 * to the main one, and multiplies the amount by it. With no such rate, an amount of zero or less,
 * or an amount already in the main currency, the amount comes back unchanged. The scratch sorted
 * list is a field shared by every call, and nothing here locks it.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Tariscope
{
    /// <summary>
    /// Класс - показывающий получение кэша курсов валют
    /// </summary>
    public class CurrencyRatesCache
    {

        #region [ Private Fields ] ------------------
        
        private List<Rate> listCurrency = new List<Rate>();

        private int mainCurrency = 1;
        private SortedList<DateTime, decimal> slTempSortedMatchesValues = new SortedList<DateTime, decimal>();
        #endregion
        
        #region [ Get&Set ]
        
        public int MainCurrency
        {
            get { return mainCurrency; }
            set { mainCurrency = value; }
        }
        #endregion

        #region [ public methods ] ---------------------------------------------
        public void LoadToCurrencyFromDB(SqlConnection cn)
        {
            // The list is cleared before the query and errors are swallowed, so a failed load
            // silently leaves the list empty or partial.
            listCurrency.Clear();
            try
            {
                using (SqlDataReader drRate = MSSQL.NewCommand(cn, "ab_collector_load_currencyrates", true).ExecuteReader())
                {
                    while (drRate.Read())
                    {
                        // Columns are read in Rate's constructor order: 0 start date, 1 source
                        // currency, 2 rate, 3 target currency.
                        listCurrency.Add(new Rate(drRate.GetDateTime(0), drRate.GetInt32(1), drRate.GetDecimal(2), drRate.GetInt32(3)));
                    }

                }
            }
            catch
            { }
        }
        public void AddCurrency(Rate rate)
        {
            listCurrency.Add(rate);
        }
        public void ClearRateList()
        {
            listCurrency.Clear();
        } 
        #endregion
        public decimal ConvertToMainCurrency(DateTime flowDate, int tmpCurrencyID, decimal tmpTarif)
        {
            decimal result = tmpTarif;

            try
            {
                if (mainCurrency != tmpCurrencyID && tmpTarif > 0)
                {
                    slTempSortedMatchesValues.Clear();
                    foreach (Rate rec in listCurrency)
                    {
                        //если курс на которую можно помножить выбранную стоимость тарифа еще не наступил то умножить не на что
                        if (rec.RecDate <= flowDate && rec.CurrencyID == tmpCurrencyID && rec.ToCurrencyID == mainCurrency)
                        {
                            // Two matching rates with the same date make Add throw. The catch then
                            // returns the unconverted value, and the next call clears the scratch
                            // list before use.
                            slTempSortedMatchesValues.Add(rec.RecDate, rec.Rate1);
                        }
                    }
                    if (slTempSortedMatchesValues.Count > 0)
                    {
                        // The sorted list orders by date, so its last entry is the newest
                        // applicable rate. Example: rates 2.0 dated day 1 and 2.5 dated day 10, a
                        // flow on day 12 and an amount of 4 give 4 × 2.5 = 10. No conversion is
                        // chained through a third currency.
                        result = result * slTempSortedMatchesValues.Values[slTempSortedMatchesValues.Count - 1];
                        slTempSortedMatchesValues.Clear();
                    }

                }
            }
            catch (Exception ex)
            {
                ex.Message.ToString();
            }

            return result;
        }
    }
}
