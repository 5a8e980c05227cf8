using QuataRo.Tariscope.Common;
using System;
using System.Globalization;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Exchange
{
    /// <summary>
    /// Reads one exchange rate from a web page as a currency profile item describes it.
    /// </summary>
    internal static class RateLoader
    {
        /// <summary>
        /// Downloads the item's Url (through the profile's proxy when it uses one) and reads the
        /// rate from it; 0 when the page does not hold it. Download errors are thrown.
        /// </summary>
        internal static decimal LoadValue(CurrencyItem Item, CurrencyConfiguration Configuration)
        {
            var handler = new HttpClientHandler();
            if (Configuration.UseProxy && !string.IsNullOrWhiteSpace(Configuration.ProxyURL))
            {
                handler.UseProxy = true;
                handler.Proxy = new WebProxy(Configuration.ProxyURL)
                {
                    Credentials = string.IsNullOrEmpty(Configuration.ProxyUser) ? null : new NetworkCredential(Configuration.ProxyUser, Configuration.ProxyPassword)
                };
            }

            using (var client = new HttpClient(handler))
            {
                return ReadValue(client.GetStringAsync(Item.Url).GetAwaiter().GetResult(), Item);
            }
        }

        /// <summary>
        /// The value starts after Startkey1 and then Startkey2 (each searched after the previous,
        /// an empty key is skipped) and ends before EndKey (or at the page end); RegExMatch, when
        /// set, picks the number out of that text. FloatingPointChar is the decimal separator and
        /// the number is multiplied by Factor.
        /// </summary>
        private static decimal ReadValue(string Page, CurrencyItem Item)
        {
            int start = 0;
            foreach (var key in new[] { Item.Startkey1, Item.Startkey2 })
            {
                if (string.IsNullOrEmpty(key)) continue;
                int i = Page.IndexOf(key, start, StringComparison.Ordinal);
                if (i < 0) return 0;
                start = i + key.Length;
            }

            int end = string.IsNullOrEmpty(Item.EndKey) ? -1 : Page.IndexOf(Item.EndKey, start, StringComparison.Ordinal);
            string text = end < 0 ? Page.Substring(start) : Page.Substring(start, end - start);

            if (!string.IsNullOrEmpty(Item.RegExMatch))
            {
                var match = Regex.Match(text, Item.RegExMatch);
                if (!match.Success) return 0;
                text = match.Value;
            }

            text = text.Trim();
            if (!string.IsNullOrEmpty(Item.FloatingPointChar) && Item.FloatingPointChar != ".")
                text = text.Replace(".", string.Empty).Replace(Item.FloatingPointChar, ".");

            if (!decimal.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out decimal value))
                return 0;

            return value * (decimal)Item.Factor;
        }
    }
}
