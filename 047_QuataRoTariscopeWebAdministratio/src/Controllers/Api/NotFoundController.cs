/*
 * Gives API callers a JSON error body with a 404 status.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Models.Api;

using System.Net;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class NotFoundController : BaseApiController
    {
        public NotFoundController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        /// <summary>
        /// Setting StatusCode on the JsonResult makes the ApiErrorMessage go out as a 404 instead
        /// of the default 200.
        /// </summary>
        [HttpGet]
        public IActionResult Get() => new JsonResult(new ApiErrorMessage<string>("Method not found")) { StatusCode = (int)HttpStatusCode.NotFound };
    }
}
