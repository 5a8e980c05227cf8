/*
 * Holds a head gateway route and its list of gateway routes; Gateways starts empty and HeadGateway
 * null.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class GatewaysTableModel
    {
        public Route HeadGateway { get; set; }
        public List<Route> Gateways { get; set; }

        public GatewaysTableModel()
        {
            Gateways = new List<Route>();
        }
    }
}
