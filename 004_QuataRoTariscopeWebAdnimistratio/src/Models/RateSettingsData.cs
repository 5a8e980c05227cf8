using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// بدست آوردن نرخ از طریق شناسه تعرفه
    /// </summary>
    public class RateSettingsData
    {
        /// <summary>
        /// Ties a rate to a subscriber category and a call type.
        /// </summary>
        public int RateID;
        public int CategoryID;
        public EnumCallType CallType;
    }
}
