/*
 * Maps string keys to country models, and the dictionary starts empty.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models
{
    public class ContainerModel
    {
        public Dictionary<string, CountryModel> Data { get; set; } = new Dictionary<string, CountryModel>();
    }
}
