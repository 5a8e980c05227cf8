/*
 * Pairs a DAL telephone code entity with a Guid ID, localized names, an integer call type, and
 * category and tariff Guid links. GetBody returns Body unchanged.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class Code : WrapperBase, IGetBody<DAL.TelephoneCodeInfo>
    {
        public DAL.TelephoneCodeInfo Body { get; set; }

        public Dictionary<string, string> Names { get; set; } = new Dictionary<string, string>();

        public Guid CategoryLink { get; set; }

        public Guid TarifLink { get; set; }

        public int CallType { get; set; }

        public DAL.TelephoneCodeInfo GetBody()
        {
            return Body;
        }
    }
}
