/*
 * Renders the personal area's error pages: a general technical error page, a 404 page and a 500
 * page, each as a plain view with no model.
 */
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Filters;
using Microsoft.AspNetCore.Http;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    using QuataRo.Tariscope.WebAdministration.Controllers.Base;

    public class PersonalAreaErrorsController : BasePersonalAreaController
    {
        public PersonalAreaErrorsController(IHttpContextAccessor contextAccessor)
            : base(contextAccessor)
        { }

        /// <summary>
        /// Only this action is marked IgnoreLicenseFilter; the 404 and 500 actions do not have it.
        /// </summary>
        [IgnoreLicenseFilter]
        [Route("PersonalArea/Error")]
        public IActionResult TechnicalError()
        {
            return View();
        }

        [Route("PersonalArea/Error/404")]
        public IActionResult NotFoundError()
        {
            return View();
        }

        [Route("PersonalArea/Error/500")]
        public IActionResult InternalError()
        {
            return View();
        }
    }
}
