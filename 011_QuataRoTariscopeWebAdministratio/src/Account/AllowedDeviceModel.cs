/*
 * Flat record of one device, the node it belongs to, and whether it is allowed.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class AllowedDeviceModel
    {
        public int ID { get; set; }
        public int NodeID { get; set; }
        public bool IsAllowed { get; set; }
        public string DeviceName { get; set; }
    }
}
