/*
 * Connection details Connect turns into an LDAP URL and bind; AuthType defaults to 1 (Secure) when
 * unset.
 */
namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    public class LDAPLoginCredentialsModel
    {
        public string ServerName { get; set; }
        public string RootDC { get; set; }
        public string Login { get; set; }
        public string Password { get; set; }
        public int AuthType { get; set; } = 1;
        public bool IsAutomatic { get; set; }        
    }
}
