/*
 * Holds the access code, call type, current and previous direction, two optional slots each for
 * incoming and outgoing provider IDs, and an optional linked PBX ID.
 */
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// طبقه بندی نوع تماس
    /// </summary>
    internal class ProviderAndCallTypeResult
    {
        internal string AccessCode;
        internal EnumCallType CallType;
        internal CallDirection Direction;
        internal CallDirection PrevDirection;
        internal int? ProviderIncomingID;
        internal int? ProviderIncomingID2;
        internal int? ProviderOutgoingID;
        internal int? ProviderOutgoingID2;
        internal int? LinkedPBXID;
    }
}
