/*
 * Renders the abonent navigation bar view without passing any model or view data.
 */
using Microsoft.AspNetCore.Mvc;

namespace QuataRo.Tariscope.WebAdministration
{
    [ViewComponent(Name = "AbonentNavBar")]
    public class AbonentNavBarComponent : ViewComponent
    {
        public IViewComponentResult Invoke()
        {
            return View();
        }
    }
}
