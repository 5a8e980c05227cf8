/*
 * Pairs a computed provider report result with its settings model.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderDetalizationViewDisplayResult
{
    public ProviderDetalizationViewResult View { get; set; }

    public ProviderDetalizationView Model { get; set; }
}
