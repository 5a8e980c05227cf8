/*
 * A zip code and a street, held as two plain strings.
 */
namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    public class AddrModel
    {
        public string ZipCode { get; set; }
        public string Street { get; set; }
    }
}
