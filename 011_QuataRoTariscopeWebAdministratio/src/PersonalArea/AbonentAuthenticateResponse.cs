/*
 * Reports the outcome of an Abonent sign-in: overall success, the active and password checks, AD
 * flags and error text, the user ID, a token and its validity span.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class AbonentAuthenticateResponse
    {
        public bool IsSuccess { get; set; }

        public bool IsActiveAbonent { get; set; }

        public bool IsValidPassword { get; set; }

        public bool IsAD { get; set; }

        public bool IsADSuccess { get; set; }

        public int UserID { get; set; }

        public string Token { get; set; }

        public System.TimeSpan ValidTime { get; set; }

        public string ADErrorMessage { get; set; }
    }
}
