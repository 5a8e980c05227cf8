/*
 * Summary row for a user: identifier, name, mail, a single role string and an admin flag.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class UserModel
    {
        public string ID { get; set; }

        public string Name { get; set; }

        public string Mail { get; set; }

        public string Role { get; set; }

        public bool IsAdmin { get; set; }
    }
}
