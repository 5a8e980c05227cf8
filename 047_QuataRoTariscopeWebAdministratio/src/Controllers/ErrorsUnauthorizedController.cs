using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Controller responsible for displaying requested errors for unauthorized users.
    /// </summary>
    public class ErrorsUnauthorizedController : TariscopeController
    {
        /// <summary>
        /// Controller responsible for license server errors.
        /// </summary>
        /// <returns>License Server Error.</returns>
        [Route("/Error/LicenseServer")]
        public IActionResult TSMainError()
        {
            return View();
        }



        /// <summary>
        /// Controller responsible for data server connection errors.
        /// </summary>
        /// <returns>Data Server Error.</returns>
        [Route("/Error/DataServer")]
        public IActionResult SQLConnectionError()
        {
            return View();
        }
    }
}
