/*
 * Carries a provider's name, description, country, language, update date and URL, with no logic.
 */
using System;
namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Provider info model
    /// </summary>
    public class ProviderWebInfoModel
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string Country { get; set; }
        public string Language { get; set; }
        public DateTime UpdateDate { get; set; }
        public string URL { get; set; }
    }
}
