/*
 * Step 7 input: a pKey value paired with DeviceID.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.DeviceWizard
{
    public class Step7Model
    {
        public int pKey { get; set; }
        public int DeviceID { get; set; }
    }
}
