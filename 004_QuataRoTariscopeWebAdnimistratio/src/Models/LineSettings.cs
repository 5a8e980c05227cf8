/*
 * Holds per-line settings; CallType starts as Unknown, and the provider, virtual abonent and
 * linked PBX IDs stay null until set.
 */
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class LineSettings
    {
        public EnumCallType CallType = EnumCallType.Unknown;
        public string AccessCode;
        public int? ProviderID;
        public int? ProviderID2;
        public int? VirtualAbonentID;
        public int? LinkedPBXID;
    }
}
