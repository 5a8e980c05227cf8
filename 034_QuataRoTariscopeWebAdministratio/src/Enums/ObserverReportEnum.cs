namespace QuataRo.Tariscope.WebAdministration.Server.Enums
{
    /// <summary>
    /// What an observer reports to the main server; each value updates one field of its ObserverItem.
    /// </summary>
    public enum ObserverReportEnum
    {
        ObserverStart,
        DBConnect,
        DBDisconnect,
        DSConnect,
        DSDisconnect,
        CDRReceived,
        CallReceived
    }
}
