/*
 * Menu entry for one node: its ID, its name and a device ID-to-name map, empty at construction.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class NodeMenuModel
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public Dictionary<int, string> Devices { get; set; }
        public NodeMenuModel()
        {
            Devices = new Dictionary<int, string>();
        }
    }
}
