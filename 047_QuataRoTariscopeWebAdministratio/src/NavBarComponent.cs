/*
 * Renders the main navigation bar after putting two flags into ViewBag for the view: whether the
 * license service reports a provider setup, and whether the current user holds the admin or
 * dashboardowner role.
 */
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration
{
    [ViewComponent(Name = "NavBar")]
    public class NavBarComponent : ViewComponent
    {
        private readonly LicenseService licenseService;

        public NavBarComponent(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        public async Task<IViewComponentResult> InvokeAsync()
        {
            ViewBag.IsProvider = await licenseService.IsProvider();
            ViewBag.Dashboard = User.IsInRole("admin") || User.IsInRole("dashboardowner");
            return View();
        }
    }
}
