/*
 * Holds step 2 device-wizard input: the device name, optional dialing code strings and a NodeID.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step2Model
    {
        public string DeviceName { get; set; }
        public string? LongDistanceCode { get; set; }
        public string? InternationalCode { get; set; }
        public string? CountryCodes { get; set; }
        public string? RegionCodes { get; set; }
        public int NodeID { get; set; }
    }
}
