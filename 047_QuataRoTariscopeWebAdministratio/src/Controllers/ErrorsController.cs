using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Controller responsible for displaying requested errors.
    /// </summary>
    [Authorize]
    [TypeFilter(typeof(LicenseFilter))]
    public class ErrorsController : TariscopeController
    {
        /// <summary>
        /// Controller responsible for invalid url errors (404).
        /// </summary>
        /// <returns>Not Found Error.</returns>
        [Route("/Error/404")]
        public IActionResult NotFoundView()
        {
            return View();
        }



        /// <summary>
        /// Controller responsible for internal server errors (500).
        /// </summary>
        /// <returns>Internal Server Error.</returns>
        [Route("/Error/500")]
        public IActionResult InternalError()
        {
            return View();
        }
    }
}
