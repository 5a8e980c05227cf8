/*
 * Pairs one route with its trunk routes; Trunks starts empty and Route stays null until set.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class RouteTableModel
    {
        public Route Route { get; set; }
        public List<Route> Trunks { get; set; }
        public RouteTableModel()
        {
            Trunks = new List<Route>();
        }
    }
}
