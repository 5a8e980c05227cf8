/*
 * Describes a country with localized names, a code, a validity window that defaults to a wide
 * fixed range, and separate city and provider code lists that both start empty.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class CountryModel
    {
        public Dictionary<string, string> Names { get; set; } = new Dictionary<string, string>();

        public string Code { get; set; } = string.Empty;

        public DateTime From { get; set; } = new DateTime(1900, 1, 1);

        public DateTime To { get; set; } = new DateTime(3000, 1, 1);

        public List<CodeModel> Cities { get; set; } = new List<CodeModel>();

        public List<CodeModel> Providers { get; set; } = new List<CodeModel>();
    }
}
