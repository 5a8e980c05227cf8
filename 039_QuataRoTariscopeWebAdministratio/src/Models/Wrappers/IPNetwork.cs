/*
 * Pairs a DAL IP network entity with a Guid ID and with category and tariff Guid links. GetBody
 * returns Body unchanged.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public class IPNetwork : WrapperBase, IGetBody<DAL.IPNetwork>
    {
        public DAL.IPNetwork Body { get; set; }

        public Guid CategoryLink { get; set; }

        public Guid TarifLink { get; set; }

        public DAL.IPNetwork GetBody()
        {
            return Body;
        }
    }
}
