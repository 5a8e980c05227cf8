/*
 * Column keys and regex patterns for reading SAP BCM records. Several names share the same key
 * text, such as the ";ADDR" transfer keys.
 */
namespace SapBcm
{
    internal static class SapBcmFields
    {
        /// <summary>
        /// Matches a timestamp at the start of a line in the form yyyy-MM-dd HH:mm:ss.fff.
        /// </summary>
        public const string TimeMask = @"^\d\d\d\d-\d\d-\d\d \d\d:\d\d:\d\d\.\d\d\d";
        /// <summary>
        /// Matches any non-digit character, so replacing its matches leaves only the digits of a
        /// number.
        /// </summary>
        public const string NumberMask = @"\D";

        // originator
        public const string OutgoingOrig = ";ANumber";
        public const string OutgoingBillAs = ";BillAs";
        public const string CLID = "CALLER";

        // terminator
        public const string DialNumber = ";BNumber";
        public const string Ip = "IP";
        public const string IncomingTerm = "CALLED";
        public const string TermReason = "CAUSE";
        public const string ParentCall = ";CALL_ID";
        public const string FirstTypeOutgoingTerminatorQ = ";FirstBNumber";
        public const string InternalLinkedCallTerminator = "NormalizedNumber";
        public const string DTMFTransferTerminator = ";ADDR";
        public const string InternalTransferTerminator = ";ADDR";
        public const string QueueTerminator = "ADDR";
    }
}
