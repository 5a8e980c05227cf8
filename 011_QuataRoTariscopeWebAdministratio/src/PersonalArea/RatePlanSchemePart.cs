/*
 * One rate plan option for selection lists: its ID, its name and whether it is selected.
 */
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class RatePlanSchemePart
    {
        public int PlanID { get; set; }

        public string PlanName { get; set; }

        public bool IsSelected { get; set; }
    }
}
