/*
 * Describes a device by its id, owning node id, name and type text.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DeviceInfoModel
    {
        public int ID { get; set; }
        public int NodeID { get; set; }
        public string Name { get; set; }
        public string Type { get; set; }
    }
}
