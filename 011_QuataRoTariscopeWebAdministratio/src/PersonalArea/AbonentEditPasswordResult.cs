/*
 * Outcome of a subscriber password change, with an optional message.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class AbonentEditPasswordResult
    {
        public bool IsSuccess { get; set; }
        public string? Message { get; set; }
    }
}
