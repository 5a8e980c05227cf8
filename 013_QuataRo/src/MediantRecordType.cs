/// <summary>
/// Stage of a Mediant call record: start, connect or end, numbered 0 to 2.
/// </summary>
public enum MediantRecordType
{
    CALL_START = 0,
    CALL_CONNECT = 1,
    CALL_END = 2,
}
