/*
 * Gives every wrapper type its Guid ID property through inheritance.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public abstract class WrapperBase
    {
        public Guid ID { get; set; }
    }
}
