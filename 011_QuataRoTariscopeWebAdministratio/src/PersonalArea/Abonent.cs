/*
 * Plain record for an Abonent: ID, email, name, an avatar as a Base64 string and a password hash;
 * it has no logic.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class Abonent
    {
        public int ID { get; set; }

        public string Email { get; set; }

        public string AvatarBase64 { get; set; }

        public string Name { get; set; }

        public string PasswordHash { get; set; }
    }
}
