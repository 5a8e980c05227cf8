/*
 * Holds a PBX's internal tariff ID, its prefix length bounds (only the maximum is optional) and
 * its dialing codes.
 */
namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class PBXData
    {
        public int ID;
        public int InternalTarifID;
        public int MinPrefixLength;
        public int? MaxPrefixLength;
        public string InternationalCode;
        public string LongDistanceCode;
        public string RegionalCode;
        public string CountryCode;
    }
}
