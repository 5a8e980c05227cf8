/*
 * Groups the wrapper lists that describe tariff data for one call direction, each wrapper carrying
 * a Guid ID and a DAL entity. Every list starts empty, so entries can be added without null
 * checks.
 */
using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class CallProviderConfigurationModel
    {
        public List<Day> Days { get; set; } = new List<Day>();

        public List<IPNetwork> Networks { get; set; } = new List<IPNetwork>();

        public List<Tarif> Tarifs { get; set; } = new List<Tarif>();

        public List<TarifSetting> Settings { get; set; } = new List<TarifSetting>();

        public List<TarifModifier> Modifiers { get; set; } = new List<TarifModifier>();

        public List<TarifStage> Stages { get; set; } = new List<TarifStage>();

        public List<Code> Codes { get; set; } = new List<Code>();
    }
}
