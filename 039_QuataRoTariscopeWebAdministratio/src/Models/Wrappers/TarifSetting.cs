/*
 * Pairs a DAL tariff setting entity with a Guid ID, plan and currency Guid links, and stage and
 * modifier link lists that start empty. GetBody returns Body.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class TarifSetting : WrapperBase, IGetBody<DAL.TarifSetting>
    {
        public DAL.TarifSetting Body { get; set; }

        public List<Guid> StageLinks { get; set; } = new List<Guid>();

        public List<Guid> ModifierLinks { get; set; } = new List<Guid>();

        public Guid PlanLink { get; set; }

        public Guid CurrencyLink { get; set; }

        public DAL.TarifSetting GetBody()
        {
            return Body;
        }
    }
}
