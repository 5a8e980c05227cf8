/*
 * Step 4 input: access code and selected provider for DeviceID.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step4Model
    {
        public string? AccessCode { get; set; }
        public int SelectedProvider { get; set; }
        public int DeviceID { get; set; }
    }
}
