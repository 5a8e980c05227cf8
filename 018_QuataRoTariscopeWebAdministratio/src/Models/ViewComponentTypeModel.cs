/*
 * Pairs a component type key with its display text.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class ViewComponentTypeModel
    {
        public string Type { get; set; }
        public string Text { get; set; }
    }
}
