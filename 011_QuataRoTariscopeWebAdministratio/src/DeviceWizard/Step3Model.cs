/*
 * Holds step 3 input for the device given by DeviceID: pbx types, FLOW IDs and two switches.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step3Model
    {
        public string? pbxTypes { get; set; }
        public string? FLOWIDs { get; set; }
        public bool EnableFLOW { get; set; }
        public bool AggregateToNetowrks { get; set; }
        public int DeviceID { get; set; }
    }
}
