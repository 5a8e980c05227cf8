/*
 * Collects options for importing codes from a file: the file, the locale, flags for providers,
 * names and deletion, and a country selection list that starts empty.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class ImportFromFileOptions
    {
        public string File { get; set; }

        public string Locale { get; set; }

        public bool DeleteAfterProcess { get; set; }

        public bool IncludeProviders { get; set; }

        public bool IncludeCountryNamesInCode { get; set; }

        public List<string> Countries { get; set; } = new List<string>();

        public bool AllCountries { get; set; }
    }
}
