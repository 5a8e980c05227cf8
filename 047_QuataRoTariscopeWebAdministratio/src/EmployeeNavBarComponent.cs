/*
 * Renders the employee navigation bar view without passing any model or view data; the view
 * decides all of its content.
 */
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration
{
    [ViewComponent(Name = "EmployeeNavBar")]
    public class EmployeeNavBarComponent : ViewComponent
    {
        public IViewComponentResult Invoke()
        {
            return View();
        }
    }
}
