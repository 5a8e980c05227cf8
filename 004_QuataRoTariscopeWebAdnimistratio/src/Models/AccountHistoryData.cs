/*
 * Pairs an integer ID with a Usage total held as a long.
 */
namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class AccountHistoryData
    {
        public int ID;
        public long Usage;
    }
}
