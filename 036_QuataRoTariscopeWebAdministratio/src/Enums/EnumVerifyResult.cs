/*
 * Possible outcomes of key verification; OK is 0 and the rest follow as 1 to 5.
 */
namespace QuataRo.Tariscope.WebAdministration.License.Enums
{
    enum EnumVerifyResult
    {
        OK = 0,
        InvalidSign,
        InvalidComputerID,
        TrialExpired,
        KeyExpired,
        SubscriptionExpired
    }
}
