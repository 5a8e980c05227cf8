/*
 * Fetches the current or a dated exchange list as JSON, stores it, and derives rates between a
 * fixed main currency and other currencies from it. Load or Load(DateTime) must succeed first,
 * because only they fill the stored list that the rate methods read. When the main currency is
 * UAH, a stored rate is returned as is; otherwise two looked-up rates are divided.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministrator.Exchange.Models;
using System;
using System.Net;

namespace QuataRo.Tariscope.WebAdministrator.Exchange {
    /// <summary>
    /// API: https://bank.gov.ua/NBUStatService/v1/statdirectory/exchange?date=20200630&json
    /// </summary>
    public class NBU {
        // Settings: a host may point these at another address (its settings file); the defaults are the published API.
        public static string NBU_EXCHANGE_URL { get; set; } = "https://bank.gov.ua/NBUStatService/v1/statdirectory/exchange?json";
        public static string NBU_EXCHANGE_BY_DATE_URL { get; set; } = "https://bank.gov.ua/NBUStatService/v1/statdirectory/exchange?date={0}&json";
        /// <summary>
        /// Letter code that results are expressed against; it is compared with "UAH" to choose the
        /// direct path.
        /// </summary>
        private readonly string MainCurrency;
        private readonly int MainCurrencyCode;
        /// <summary>
        /// Text of the last failed load; a later successful load leaves it as it was.
        /// </summary>
        public string Message { get; set; }
        /// <summary>
        /// Set by each Load whose download and parse both complete.
        /// </summary>
        private Response NBUResponse;
        public NBU(string MainCurrency, int MainCurrencyCode) {
            this.MainCurrency = MainCurrency;
            this.MainCurrencyCode = MainCurrencyCode;
        }
        /// <summary>
        /// Загрузка данных с NBU
        /// </summary>
        public bool Load() {
            try {
                using (WebClient wc = new WebClient()) {
                    NBUResponse = JsonConvert.DeserializeObject<Response>(wc.DownloadString(NBU_EXCHANGE_URL));
                }
                // A null or empty list counts as failure, though it is still stored.
                return NBUResponse != null && NBUResponse.Count > 0;

            }
            catch (Exception ex) {
                Message = ex.Message;
            }
            return false;
        }
        public bool Load(DateTime dt) {
            try {
                using (WebClient wc = new WebClient()) {
                    // The date is written as yyyyMMdd digits into the {0} slot of the dated URL.
                    NBUResponse = JsonConvert.DeserializeObject<Response>(wc.DownloadString(string.Format(NBU_EXCHANGE_BY_DATE_URL, dt.ToString("yyyyMMdd"))));
                }
                return NBUResponse != null && NBUResponse.Count > 0;

            }
            catch (Exception ex) {
                Message = ex.Message;
            }
            return false;
        }
        public decimal GetRateTo(string Code) {
            if (MainCurrency == "UAH") {
                return NBUResponse.GetRate(Code);
            }
            else {
                decimal Rate = NBUResponse.GetRate(MainCurrency);
                decimal RateCurr = NBUResponse.GetRate(Code);
                // Main rate 27.5 and target rate 30 give 27.5 / 30 ≈ 0.9167. A 0 from either
                // lookup means the code is absent, so 0 is returned instead of dividing by zero.
                if (Rate > 0M && RateCurr > 0) {
                    return  Rate / RateCurr;
                } else {
                    return 0;
                }
            }            
        }
        public decimal GetRateTo(int Code) {
            // Numeric counterpart of the string overload: 980 takes the same direct path as "UAH"
            // there, and the two main-currency fields are not checked against each other.
            if (MainCurrencyCode == 980) {
                return NBUResponse.GetRate(Code);
            }
            else {
                decimal Rate = NBUResponse.GetRate(MainCurrencyCode);
                decimal RateCurr = NBUResponse.GetRate(Code);
                if (Rate > 0M && RateCurr > 0) {
                    return Rate / RateCurr;
                }
                else {
                    return 0;
                }
            }
        }
        public decimal GetRateFrom(string Code) {
            if (MainCurrency == "UAH") {
                return NBUResponse.GetRate(Code);
            }
            else {
                decimal Rate = NBUResponse.GetRate(MainCurrency);
                decimal RateCurr = NBUResponse.GetRate(Code);
                if (Rate > 0M && RateCurr > 0) {
                    // Inverse of GetRateTo: with the same 27.5 and 30, this gives 30 / 27.5 ≈
                    // 1.0909.
                    return RateCurr / Rate;
                }
                else {
                    return 0;
                }
            }
        }
        public decimal GetRateFrom(int Code) {
            if (MainCurrencyCode == 980) {
                return NBUResponse.GetRate(Code);
            }
            else {
                decimal Rate = NBUResponse.GetRate(MainCurrencyCode);
                decimal RateCurr = NBUResponse.GetRate(Code);
                // Same zero guard as above, keyed by numeric code.
                if (Rate > 0M && RateCurr > 0) {
                    return RateCurr / Rate;
                }
                else {
                    return 0;
                }
            }
        }
    }
}
