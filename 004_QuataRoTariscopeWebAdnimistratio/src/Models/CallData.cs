using System;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// Cost and Cost2 stay null until the call is rated; the second cost and setting go with a
    /// second provider.
    /// </summary>
    public class CallData
    {
        public long ID;
        /// <summary>
        /// ParentID is 0 for PBX calls. 
        /// If pair of calls are recorded, the other call ID is in this field
        /// </summary>
        public long ParentID;
        public int PBXID;
        public RecordTypeEnum RecType;
        public CallDirection Direction;
        public EnumCallType CallType;
        public DateTime CallDateTime;
        /// <summary>
        /// Whole seconds; rounding and free seconds from the rate settings are applied to this
        /// value.
        /// </summary>
        public int CallSeconds;
        public string AuthCode;
        public decimal? Cost;
        public decimal? Cost2;
        public int? FromAbonentID;
        public int? ToAbonentID;
        public int? TarifSettingID;
        public int? TarifSettingID2;
        public int CategoryID;
    }
}
