/*
 * Groups one provider's incoming and outgoing per-call-type rows, finds rows by call type, applies
 * display conversions to every row, and totals each direction into its own summary line.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderDetailsModel
{
    public string ProviderName { get; set; }
    public bool IncludeSummaryLine { get; set; }
    public List<ProviderCallsResultModel> IncomingRows { get; set; }
    public List<ProviderCallsResultModel> OutgoingRows { get; set; }
    public ProviderCallsResultModel IncomingSummaryLine { get; set; }
    public ProviderCallsResultModel OutgoingSummaryLine { get; set; }

    public ProviderDetailsModel()
    {
        this.IncomingRows = new List<ProviderCallsResultModel>();
        this.OutgoingRows = new List<ProviderCallsResultModel>();
    }

    /// <summary>
    /// Call types come from the incoming rows whenever any exist, and from the outgoing rows only
    /// when none do, so outgoing-only types are left out while incoming rows are present.
    /// </summary>
    public List<short> GetCallTypes() =>
        (this.IncomingRows.Count > 0 ? this.IncomingRows : this.OutgoingRows).Select(i => i.CallType).ToList();

    /// <summary>
    /// A call type with no row yields a new zeroed row instead of null, so callers can read its
    /// values directly; that row is not added to the list.
    /// </summary>
    public ProviderCallsResultModel GetIncomingRow(short CallType) =>
        this.IncomingRows.FirstOrDefault(x => x.CallType == CallType) ?? new ProviderCallsResultModel();

    public ProviderCallsResultModel GetOutgoginRow(short CallType) =>
        this.OutgoingRows.FirstOrDefault(x => x.CallType == CallType) ?? new ProviderCallsResultModel();

    /// <summary>
    /// Conversions change the stored rows in place and leave the summary lines untouched, so run
    /// CalculateSummaryLines after converting to keep the totals in the same units.
    /// </summary>
    public void ConvertDuration(DurationDisplayType type)
    {
        foreach (ProviderCallsResultModel incomingRow in this.IncomingRows)
            incomingRow.ConvertDuration(type);
        foreach (ProviderCallsResultModel outgoingRow in this.OutgoingRows)
            outgoingRow.ConvertDuration(type);
    }

    public void ConvertMoney(MoneyDisplayType type)
    {
        foreach (ProviderCallsResultModel incomingRow in this.IncomingRows)
            incomingRow.ConvertMoney(type);
        foreach (ProviderCallsResultModel outgoingRow in this.OutgoingRows)
            outgoingRow.ConvertMoney(type);
    }

    /// <summary>
    /// Summary objects are created when missing and then overwritten, so each call recomputes from
    /// the current rows; their CallType stays 0, and with no rows every total is zero.
    /// </summary>
    public void CalculateSummaryLines()
    {
        if (IncomingSummaryLine == null)
            IncomingSummaryLine = new ProviderCallsResultModel();
        IncomingSummaryLine.Duration = IncomingRows.Sum(x => x.Duration);
        IncomingSummaryLine.Money = IncomingRows.Sum(x => x.Money);
        IncomingSummaryLine.Count = IncomingRows.Sum(x => x.Count);

        if (OutgoingSummaryLine == null)
            OutgoingSummaryLine = new ProviderCallsResultModel();
        OutgoingSummaryLine.Duration = OutgoingRows.Sum(x => x.Duration);
        OutgoingSummaryLine.Money = OutgoingRows.Sum(x => x.Money);
        OutgoingSummaryLine.Count = OutgoingRows.Sum(x => x.Count);
    }
}
