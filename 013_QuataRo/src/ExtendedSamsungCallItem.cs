/*
 * Call item that adds the row's call index and record-type code; only ID and PBXID are copied from
 * the given call.
 */
using QuataRo.Tariscope.Common;

public class ExtendedSamsungCallItem : CallItem
{
    public string CIndex { get; set; }
    public string FG { get; set; }
    public ExtendedSamsungCallItem(CallItem callItem)
    {
        ID = callItem.ID;
        PBXID = callItem.PBXID;
    }

}
