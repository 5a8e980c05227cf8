/*
 * Describes a route by ID, number, template and description, with its trunks; ToString shows only
 * the route number.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class RouteModel
    {
        public int ID { get; set; }
        public int Route { get; set; }
        public string Template { get; set; }
        public string Description { get; set; }
        public List<TrunkModel> Trunks { get; set; }
        public override string ToString() => $"Route {Route}";
    }
}
