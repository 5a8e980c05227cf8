/*
 * Records a provider's ID, the call types chosen for it, and whether to add a summary line.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderSettings
{
    public int ProviderID { get; set; }
    public List<short> CallTypes { get; set; }
    public bool IncludeSummaryLine { get; set; }

    public ProviderSettings() => CallTypes = new List<short>();
}
