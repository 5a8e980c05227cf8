/*
 * Maps one exchange-feed entry to properties by JSON name, starting from placeholder defaults, and
 * parses its text date on demand.
 */
using Newtonsoft.Json;
using System;
using System.Globalization;

namespace QuataRo.Tariscope.WebAdministrator.Exchange.Models {
    public class ResponseItem {
        public ResponseItem() {
            CodeISO = 840;
            Code = "USD";
            Date = "01.01.2000";
            Rate = 0M;
            // Set after Code, so Name starts as the same letter code.
            Name = Code;
        }
        [JsonProperty("r030")]
        public int CodeISO { get; set; }
        [JsonProperty("txt")]
        public string Name { get; set; }
        [JsonProperty("rate")]
        public decimal Rate { get; set; }
        [JsonProperty("cc")]
        public string Code { get; set; }
        [JsonProperty("exchangedate")]
        public string Date { get; set; }
        [JsonIgnore]
        public DateTime GetDate { get {
                // Any parse failure, null Date included, returns a fixed fallback date rather than
                // throwing.
                try {
                    return DateTime.ParseExact(Date, "dd.MM.yyyy", CultureInfo.InvariantCulture);
                }
                catch { return new DateTime(2000, 1, 1); }
            } }
    }
}
