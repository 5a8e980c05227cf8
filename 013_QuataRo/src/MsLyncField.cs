/// <summary>
/// Maps each call field the Lync parser needs to the exact column name in a CSV header row; the
/// parser looks these names up in its header-to-index map, so the text must match the header
/// exactly.
/// </summary>
public class MsLyncField
{
    public const string SessionIdTime = "SessionIdTime";
    public const string SessionEndTime = "EndTime";
    public const string FromGatewayName = "FromGateway";
    public const string FromNumber = "FromPhone";
    public const string ToNumber = "ToPhone";
    public const string FromUser = "FromUri";
    public const string ToUser = "ToUri";
    public const string ReferredByUri = "ReferredByUri";
    public const string ToGatewayName = "ToGateway";
    public const string SessionIdSeq = "SessionIdSeq";
}
