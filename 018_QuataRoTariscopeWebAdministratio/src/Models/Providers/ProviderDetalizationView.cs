/*
 * Holds the settings of a provider detail report: the chosen providers and call types, the period,
 * display units for duration and money, and whether incoming, outgoing and summary lines appear.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderDetalizationView
{
    public List<ProviderSettings> Providers { get; set; }
    public DateTime From { get; set; }
    public bool PeriodFromEnable { get; set; }
    public DateTime To { get; set; }
    public bool PeriodToEnable { get; set; }
    public bool IncludeSummaryLine { get; set; }
    public DateTime LastEditTime { get; set; }
    public string Owner { get; set; }
    public int YearNumber { get; set; }
    public int MonthNumber { get; set; }
    public DurationDisplayType DurationDisplayType { get; set; }
    public MoneyDisplayType MoneyDisplayType { get; set; }
    public CallsViewPeriod Period { get; set; }
    public bool IncludeIncoming { get; set; }
    public bool IncludeOutgoing { get; set; }

    public ProviderDetalizationView()
    {
        // Defaults: a last-month period with From one month before To, the current year and month,
        // duration shown in minutes, both directions included and an empty provider list;
        // MoneyDisplayType keeps its enum default.
        this.Owner = "webadmin@company.example";
        this.LastEditTime = DateTime.Now;
        this.To = DateTime.Now;
        this.From = this.To.AddMonths(-1);
        this.Period = CallsViewPeriod.LastMonth;
        this.YearNumber = DateTime.Now.Year;
        this.MonthNumber = DateTime.Now.Month;
        this.DurationDisplayType = DurationDisplayType.Minutes;
        this.Providers = new List<ProviderSettings>();
        this.IncludeIncoming = true;
        this.IncludeOutgoing = true;
    }
}
