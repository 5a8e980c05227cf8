/*
 * A head route plus per-route rows, each a RouteTableModel with its trunks; Routes starts empty.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class RoutesTableModel
    {
        public Route HeadRoute { get; set; }
        public List<RouteTableModel> Routes { get; set; }

        public RoutesTableModel()
        {
            Routes = new List<RouteTableModel>();
        }
    }
}
