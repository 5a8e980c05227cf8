/*
 * Groups a device's routes and gateways; ToString reports both counts, labelling the gateway count
 * as trunks, and needs both lists non-null.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class RoutingModel
    {
        public string DeviceName { get; set; }
        public List<RouteModel> Routes { get; set; }
        public List<GatewayModel> Gateways { get; set; }
        public override string ToString() => $"Device {DeviceName}, Routes {Routes.Count}, Trunks {Gateways.Count}";
    }
}
