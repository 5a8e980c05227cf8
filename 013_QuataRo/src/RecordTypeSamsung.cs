/// <summary>
/// Record-type codes from columns 43–44 of a Samsung row; ParserSamsung compares them with the
/// trimmed, upper-cased field.
/// </summary>
class RecordTypeSamsung
{
    public const string Incoming = "I";
    public const string Outgoing = "O";
    public const string OutgoingTransfer = "OT";
    public const string IncomingTransfer = "IT";
    public const string IteratedTransfer = "TT";
    public const string Transfer = "T";
    public const string IncomingRelocate = "IR";
    public const string IncomingAnswered = "IA";
    public const string AbandonedCall = "A";
}
