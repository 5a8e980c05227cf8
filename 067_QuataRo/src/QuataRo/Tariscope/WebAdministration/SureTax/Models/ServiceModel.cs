/*
 * Pairs a service name with an integer period; nothing is computed.
 */
namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    public class ServiceModel
    {
        public string Name { get; set; }
        public int Period { get; set; }
    }
}
