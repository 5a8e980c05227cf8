/*
 * Holds a replacement telephone number, an optional provider ID and a save flag.
 */
namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class PrefixesData
    {
        public int? ProviderID;
        public string NewTelephone;
        public bool IsSave;
    }
}
