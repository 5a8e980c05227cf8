/*
 * Call categories numbered 0 to 14 in declaration order, plus NotOverride, fixed at -1 outside
 * that range.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum CallType
    {
        Unknown,
        Internal,
        Incoming,
        Local,
        National,
        International,
        Mobile,
        Transit,
        CallStart,
        DataTransferTraffic,
        DataTransferDuration,
        VoIP,
        Corporate,
        SMS,
        MMS,
        NotOverride = -1,
    }
}
