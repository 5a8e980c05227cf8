/*
 * Holds a server name, user id and password as separate strings.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ConnectionStringModel
    {
        public string ServerName { get; set; }
        public string UserID { get; set; }
        public string Password { get; set; }

    }
}
