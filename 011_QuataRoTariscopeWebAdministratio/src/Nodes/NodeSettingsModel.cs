/*
 * Plain node settings: three integer options and the AutoAccountID switch.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class NodeSettingsModel
    {
        public int UseAccounts { get; set; }
        public int ControlLimiting { get; set; }
        public int Raiting { get; set; }
        public bool AutoAccountID { get; set; }
    }
}
