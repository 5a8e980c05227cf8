/*
 * Describes one provider: its name and description, the categories, currencies and plans shared at
 * provider level, and separate incoming and outgoing call configurations.
 */
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class ProviderConfigurationModel
    {
        public string Name { get; set; }

        public string Description { get; set; }

        public List<Category> Categories { get; set; } = new List<Category>();

        public List<Currency> Currencies { get; set; } = new List<Currency>();

        public List<Plan> Plans { get; set; } = new List<Plan>();

        /// <summary>
        /// Both direction models are created at construction, so Incoming and Outgoing stay
        /// non-null until reassigned.
        /// </summary>
        public CallProviderConfigurationModel Incoming { get; set; } = new CallProviderConfigurationModel();

        public CallProviderConfigurationModel Outgoing { get; set; } = new CallProviderConfigurationModel();
    }
}
