/// <summary>
/// Seznam vseh toolbar in subitem kljucev
/// </summary>
internal static class TariscopeKeys
{
    /// <summary>
    /// REFRESH and SAVE hold the same strings as REFRESHITEM and SAVEITEM below, so code comparing
    /// key strings sees each pair as one key.
    /// </summary>
    public const string REFRESH = "REFRESH";
    public const string STORAGE = "STORAGE";
    public const string REPORTS = "REPORTS";

    public const string CONNECTIONSTRINGNET = "CONNECTIONSTRINGNET";
    public const string SAVE = "SAVE";
    /// <summary>
    /// The value is AGGREGATOR rather than the constant's name, so matching on the raw string must
    /// use AGGREGATOR.
    /// </summary>
    public const string AGGREGATORKEY = "AGGREGATOR";

    /// <summary>
    /// Composite format string: string.Format with "A1" yields "FLOWCOLLECTOR.A1", one key per
    /// collector.
    /// </summary>
    public const string SERVICE_IPCOLLECTOR = "FLOWCOLLECTOR.{0}";

    public const string REFRESHITEM = "REFRESH";
    public const string ADDITEM = "ADD";
    public const string EDITITEM = "EDIT";
    public const string DELETEITEM = "DELETE";
    public const string RENAMEITEM = "RENAME";
    public const string SAVEITEM = "SAVE";
    public const string ADDCOPYITEM = "ADDCOPY";

    public const string MOVEITEM = "MOVE";

    public const string STARTAllITEM = "STARTALL";
    public const string STOPAllITEM = "STOPALL";
    /// <summary>
    /// RUN here and CONNECT below differ from their constant names; string matching uses the value,
    /// not the name.
    /// </summary>
    public const string STARTITEM = "RUN";
    public const string STOPITEM = "STOP";
    public const string INSTALLITEM = "CONNECT";
    public const string CLEARLOGITEM = "CLEARLOG";
    public const string SHOWFOLDER = "SHOWFOLDER";
    public const string IMPORTITEM = "IMPORT";
    public const string EXPORTITEM = "EXPORT";
    public const string UPLOADITEM = "UPLOAD";

    public const string SETDEFAULTITEM = "SETDEFAULT";

    public const string SEP = "SEP";
    public const string SEP2 = "SEP2";
    public const string SEP3 = "SEP3";

    public const string HISTORYITEM = "HISTORY";
    public const string CONFIGITEM = "CONFIG";

    // Netflow
    public const string NETFLOWKEY = "NETFLOW";
    /// <summary>
    /// NETFLOWCONFIG and NETFLOWHISTORY prefix NETFLOW, unlike CONFIGITEM and HISTORYITEM above,
    /// which hold bare CONFIG and HISTORY.
    /// </summary>
    public const string NETFLOWCONFIGKEY = "NETFLOWCONFIG";
    public const string NETFLOWHISTORYKEY = "NETFLOWHISTORY";


}
