/*
 * Holds one full call record with its timing, numbers, costs, parties, abonents, telephones and
 * departments; it carries data only.
 */
using QuataRo.Tariscope.Common;

using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ViCallsModel
    {
        public long ID { get; set; }
        public int PBXID { get; set; }
        /// <summary>
        /// The call moment is held three times: as CallDateTime and split into CallDate and
        /// CallTime, all typed DateTime.
        /// </summary>
        public DateTime CallDateTime { get; set; }
        public DateTime CallDate { get; set; }
        public DateTime CallTime { get; set; }
        public DateTime EndDateTime { get; set; }
        public RecordTypeEnum RecType { get; set; }
        public string Originator { get; set; }
        public string OriginatorAuxId { get; set; }
        public string Terminator { get; set; }
        public string TerminatorAuxId { get; set; }
        public string NumberA { get; set; }
        public string NumberB { get; set; }
        /// <summary>
        /// The duration has three properties: CallDurationDays and CallSeconds as integers, and
        /// CallDuration as a string.
        /// </summary>
        public int CallDurationDays { get; set; }
        public int CallSeconds { get; set; }
        public decimal Cost { get; set; }
        public decimal Cost2 { get; set; }
        public long ParentCallID { get; set; }
        public string AccessCode { get; set; }
        public string CLID { get; set; }
        public string DNIS { get; set; }
        public string FromAbonent { get; set; }
        public string ToAbonent { get; set; }
        public string FromTelephone { get; set; }
        public int CategoryID { get; set; }
        public decimal Tarif { get; set; }
        public EnumTerminateReason ReleaseCause { get; set; }
        public string AuthCode { get; set; }
        public string ProjectCode { get; set; }
        public int NodeID { get; set; }
        /// <summary>
        /// CallDirection is a plain int here, while SimpleCallModel uses the CallDirection enum.
        /// </summary>
        public int CallDirection { get; set; }
        public EnumCallType CallType { get; set; }
        public string CallDuration { get; set; }
        public string OriginalDialnumber { get; set; }
        public string Dialnumber { get; set; }
        public string OriginalCLID { get; set; }
        public int RingTimeSeconds { get; set; }
        public int HoldTimeSeconds { get; set; }
        /// <summary>
        /// The From IDs are ints, but ToAbonentID and ToAbonentPlaneID are strings, so comparing
        /// From and To IDs needs a conversion.
        /// </summary>
        public int FromAbonentID { get; set; }
        public int FromAbonentPlaneID { get; set; }
        public string ToAbonentID { get; set; }
        public string ToAbonentPlaneID { get; set; }
        public int FromTelephoneID { get; set; }
        public int ToTelephoneID { get; set; }
        public string ToTelephone { get; set; }
        public int FromDepartmentID { get; set; }
        public string FromDepartment { get; set; }
        public int ToDepartmentID { get; set; }
        public string ToDepartment { get; set; }
    }
}
