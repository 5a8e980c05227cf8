/*
 * Describes an IP network by address and mask as text, with a description and rate and category
 * ids.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class IPNetworkModel
    {
        public int ID { get; set; }

        public string Network { get; set; }

        public string Mask { get; set; }

        public string Description { get; set; }

        public int RateID { get; set; }

        public int CategoryID { get; set; }
    }
}
