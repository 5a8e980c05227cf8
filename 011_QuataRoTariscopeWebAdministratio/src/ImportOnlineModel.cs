/*
 * Holds a list of providers, each with a name, year, URL and a dictionary of names keyed by
 * language.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ImportOnlineModel
    {
        public List<ImportOnlineProviderModel> Data { get; set; }
    }

    public class ImportOnlineProviderModel
    {
        public string Name { get; set; }
        public int Year { get; set; }
        public string URL { get; set; }
        public Dictionary<string, string> Country { get; set; }

        public string GetName(string Lang)
        {
            if (Country.ContainsKey(Lang))
            {
                return Country[Lang];
            }
            // When Lang is not a key, GetName falls back to "en"; if "en" is also missing, the
            // indexer throws.
            return Country["en"];
        }
    }
}
