/*
 * Describes a trunk by ID, number, template and description; ToString shows only the trunk number.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class TrunkModel
    {
        public int ID { get; set; }
        public int Trunk { get; set; }
        public string Template { get; set; }
        public string Description { get; set; }
        public override string ToString() => $"Trunk {Trunk}";
    }
}
