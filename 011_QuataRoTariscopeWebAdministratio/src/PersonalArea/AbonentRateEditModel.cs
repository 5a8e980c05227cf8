/*
 * Request to move a subscriber from one rate plan ID to another.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class AbonentRateEditModel
    {
        public int CurrentRateID { get; set; }
        public int NewRateID { get; set; }
    }
}
