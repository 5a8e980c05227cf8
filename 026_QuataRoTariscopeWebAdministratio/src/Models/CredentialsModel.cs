/*
 * Username and password pair, serialized as the body of the login request.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class CredentialsModel
   {
      public string Username { get; set; }
      public string Password { get; set; }
   }
}
