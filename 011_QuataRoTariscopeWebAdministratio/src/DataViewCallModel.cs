/*
 * Defines view models for call data views: three small pairs of a numeric type and its text for
 * option lists, and a flat call record whose every field is a string. Numbers, dates, durations
 * and costs are kept as ready text, so nothing here parses or checks them.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Maps a numeric call direction to its label.
    /// </summary>
    public class CallDirectionModel
    {
        public int Type { get; set; }
        public string Text { get; set; }
    }
    /// <summary>
    /// Maps a numeric call type to its label.
    /// </summary>
    public class CallTypeModel
    {
        public int Type { get; set; }
        public string Text { get; set; }
    }
    /// <summary>
    /// Maps a numeric category to its label.
    /// </summary>
    public class CategoryModel
    {
        public int Type { get; set; }
        public string Text { get; set; }
    }
    /// <summary>
    /// One call row ready for display. Its ids are strings too, so any sort on them is textual,
    /// where "10" comes before "9", unless the values are converted first.
    /// </summary>
    public class DataViewCallModel
    {
        public string ID { get; set; }

        public string NodeId { get; set; }

        public string PBXID { get; set; }

        /// <summary>
        /// CallDateTime is kept beside separate CallDate and CallTime texts; nothing here keeps the
        /// three consistent.
        /// </summary>
        public string CallDateTime { get; set; }

        public string CallDate { get; set; }

        public string CallTime { get; set; }

        public string EndDateTime { get; set; }

        public string RecType { get; set; }

        public string CallType { get; set; }

        public string CallDirection { get; set; }

        public string Originator { get; set; }

        public string OriginatorAuxId { get; set; }

        public string Terminator { get; set; }

        public string TerminatorAuxId { get; set; }

        public string NumberA { get; set; }

        public string NumberB { get; set; }

        /// <summary>
        /// CallDuration, CallDurationDays and CallSeconds are independent strings, each filled by
        /// whoever builds the row.
        /// </summary>
        public string CallDuration { get; set; }

        public string CallDurationDays { get; set; }

        public string CallSeconds { get; set; }

        /// <summary>
        /// Cost and Cost2 are text, so a consumer must parse them with the right culture before
        /// adding them up.
        /// </summary>
        public string Cost { get; set; }

        public string Cost2 { get; set; }

        public string ParentCallID { get; set; }

        public string AccessCode { get; set; }

        public string Dialnumber { get; set; }

        public string OriginalDialnumber { get; set; }

        public string CLID { get; set; }

        public string OriginalClid { get; set; }

        public string DNIS { get; set; }

        public string FromAbonent { get; set; }

        public string FromDepartment { get; set; }

        public string ToDepartment { get; set; }

        public string FromTelephone { get; set; }

        public string ToTelephone { get; set; }

        public string CallingParty { get; set; }

        public string CalledParty { get; set; }

        public string CategoryID { get; set; }

        public string Tarif { get; set; }

        public string RingTime { get; set; }

        public string HoldTime { get; set; }

        public string ReleaseCause { get; set; }

        public string AuthCode { get; set; }

        public string ProjectCode { get; set; }
    }
}
