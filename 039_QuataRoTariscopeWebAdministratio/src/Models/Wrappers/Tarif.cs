/*
 * Pairs a DAL tariff entity with a Guid ID and a list of setting Guid links that starts empty.
 * GetBody returns Body.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Tarif : WrapperBase, IGetBody<DAL.Tarif>
    {
        public DAL.Tarif Body { get; set; }

        public List<Guid> SettingLinks { get; set; } = new List<Guid>();

        public DAL.Tarif GetBody()
        {
            return Body;
        }
    }
}
