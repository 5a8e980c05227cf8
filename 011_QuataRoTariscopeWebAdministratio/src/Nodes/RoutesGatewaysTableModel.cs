/*
 * Bundles the routes table and the gateways table; both stay null until assigned.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class RoutesGatewaysTableModel
    {
        public RoutesTableModel AllRoutes { get; set; }

        public GatewaysTableModel AllGateways { get; set; }
    }
}
