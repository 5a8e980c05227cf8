/*
 * Carries one gateway record: numeric ID, gateway text, template and description.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class GatewayModel
    {
        public int ID { get; set; }
        public string Gateway { get; set; }
        public string Template { get; set; }
        public string Description { get; set; }
    }
}
