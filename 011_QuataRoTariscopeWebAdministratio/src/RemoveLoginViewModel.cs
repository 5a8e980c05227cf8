/*
 * Identifies one external login to remove, by provider and key.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class RemoveLoginViewModel
    {
        public string LoginProvider { get; set; }
        public string ProviderKey { get; set; }
    }
}
