/*
 * Lists provider detail models and adds up their summary lines into grand incoming and outgoing
 * totals.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderDetalizationViewResult : List<ProviderDetailsModel>
{
    public ProviderCallsResultModel IncomingSummaryLine { get; set; }

    public ProviderCallsResultModel OutgoingSummaryLine { get; set; }

    /// <summary>
    /// Each provider's own summaries are recomputed first, because the grand sums read them and
    /// they stay null on providers never totalled; an empty list gives zero totals.
    /// </summary>
    public void CalculateSummaryLines()
    {
        foreach (ProviderDetailsModel row in this)
            row.CalculateSummaryLines();
        if (IncomingSummaryLine == null)
            IncomingSummaryLine = new ProviderCallsResultModel();
        IncomingSummaryLine.Duration = this.Sum(x => x.IncomingSummaryLine.Duration);
        IncomingSummaryLine.Money = this.Sum(x => x.IncomingSummaryLine.Money);
        IncomingSummaryLine.Count = this.Sum(x => x.IncomingSummaryLine.Count);

        if (OutgoingSummaryLine == null)
            OutgoingSummaryLine = new ProviderCallsResultModel();
        OutgoingSummaryLine.Duration = this.Sum(x => x.OutgoingSummaryLine.Duration);
        OutgoingSummaryLine.Money = this.Sum(x => x.OutgoingSummaryLine.Money);
        OutgoingSummaryLine.Count = this.Sum(x => x.OutgoingSummaryLine.Count);
    }
}
