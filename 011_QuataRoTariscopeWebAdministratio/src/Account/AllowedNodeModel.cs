/*
 * Pairs a node and its own allow flag with the devices under it; the device list starts empty, not
 * null, after construction.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class AllowedNodeModel
    {
        public int ID { get; set; }
        public string NodeName { get; set; }
        public bool IsAllowed { get; set; }
        public List<AllowedDeviceModel> AllowedDevices { get; set; }
        public AllowedNodeModel()
        {
            AllowedDevices = new List<AllowedDeviceModel>();
        }
    }
}
