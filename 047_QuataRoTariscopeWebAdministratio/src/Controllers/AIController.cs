/*
 * Serves the AI landing page to users who pass the adminandai policy and the license overflow
 * filter. On each request it reads the current license and passes its provider and fraud flags to
 * the view through ViewBag.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Artificial intelligence
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandai")]
    public class AIController : BaseManagementController
    {
        private readonly LicenseService licenseService;

        public AIController(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        /// <summary>
        /// Index page
        /// </summary>
        [Route("AI")]
        [HttpGet]
        public async Task<IActionResult> Index()
        {
            // The license is read on every request, and the two flags copied below are all the
            // view receives from it.
            var license = await licenseService.GetInfoAsync();
            ViewBag.IsProvider = license.IsProvider;
            ViewBag.FraudIncluded = license.FraudIncluded;

            return View();
        }
    }
}
