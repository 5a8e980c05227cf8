/*
 * Carries one call's billing outcome: dialed number and caller ID, classification and direction,
 * abonents with plans and telephones with rates on both sides, costs and tariff, and rate settings
 * and providers.
 */
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// to return Calls table records
    /// </summary>
    public class UpdatedCallData
    {
        public long CallID;
        public string Dialnumber;
        public string CLID;
        public string AccessCode;
        public EnumCallType CallType;
        public CallDirection Direction;
        public int CategoryID;
        public int? FromAbonentID;
        public int? FromAbonentPlanID;
        public int? ToAbonentID;
        public int? ToAbonentPlanID;
        public int? FromTelephoneID;
        public int? FromTelephonRateID;
        public int? ToTelephoneID;
        public int? ToTelephonRateID;
        /// <summary>
        /// Cost and Tarif are non-nullable; Cost2 and each second rate setting and provider ID may
        /// be null.
        /// </summary>
        public decimal Cost;
        public decimal? Cost2;
        public decimal Tarif;
        public int? RateSettingID;
        public int? RateSettingID2;
        public int? ProviderID;
        public int? ProviderID2;
    }
}
