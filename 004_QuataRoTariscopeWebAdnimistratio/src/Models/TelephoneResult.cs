using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// دست آوردن تلفن،نرخ تلفن و گروه کاربری برای اعمال در تابع کر 
    /// </summary>
    internal class TelephoneResult
    {
        /// <summary>
        /// TelephoneID and TelephonRateID may be null; CategoryID is always set.
        /// </summary>
        internal int? TelephoneID;
        internal int? TelephonRateID;
        internal int CategoryID;
        internal EnumCallType CallType;
    }
}
