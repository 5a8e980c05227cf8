/*
 * Holds the disposition strings that ParserGrandstream.GetTerminateReason compares exactly;
 * ANSWERED has no case there and maps through the default.
 */
namespace QuataRo.Tariscope.Parser.Grandstream
{
    internal class TerminateReasonGrandstream
    {
        public const string NoAnswer = "NO ANSWER";
        public const string Busy = "BUSY";
        public const string Failed = "FAILED";
        public const string Answered = "ANSWERED";
    }
}
