/*
 * Holds the Grandstream action-type names that ParserGrandstream.GetRecordType matches exactly
 * after stripping any bracketed suffix.
 */
namespace QuataRo.Tariscope.Parser.Grandstream
{
    internal class RecordTypeGrandstream
    {
        public const string Conference = "CONFERENCE";
        public const string Transfer = "TRANSFER";
        public const string RingGroup = "RINGGROUP";
        public const string CallForward = "CALLFORWARD";
    }
}
