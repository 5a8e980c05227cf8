/*
 * Pairs a numeric view type with its display text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ViewTypeModel
    {
        public int Type { get; set; }
        public string Text { get; set; }
    }
}
