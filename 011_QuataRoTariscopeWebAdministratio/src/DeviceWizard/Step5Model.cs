/*
 * Step 5 input: the AutoDNPlane flag for DeviceID.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step5Model
    {
        public bool AutoDNPlane { get; set; }
        public int DeviceID { get; set; }
    }
}
