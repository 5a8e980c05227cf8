using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// استخراج تلفن های متصل به جدول تعرفه گذاری
    /// </summary>
    internal class TelephonesResult
    {
        /// <summary>
        /// The telephones on both ends of a call, each with its own rate.
        /// </summary>
        internal EnumCallType CallType;
        internal int FromTelephoneID;
        internal int? FromTelephonRateID;
        internal int ToTelephoneID;
        internal int? ToTelephonRateID;
        internal int CategoryID;
    }
}
