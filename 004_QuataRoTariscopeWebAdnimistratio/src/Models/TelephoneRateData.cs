/*
 * Pairs an optional telephone ID with an optional rate ID.
 */
namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class TelephoneRateData
    {
        public int? TelephoneID;
        public int? RateID;
    }
}
