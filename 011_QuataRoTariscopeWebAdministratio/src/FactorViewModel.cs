/*
 * Carries a single purpose string for a view.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class FactorViewModel
    {
        public string Purpose { get; set; }
    }
}
