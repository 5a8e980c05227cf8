/*
 * Base class for the API controllers: it applies the JWT and license attributes and exposes the
 * API user stored in the request items.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Base
{
    [JwtAuthorize]
    [TypeFilter(typeof(LicenseFilter))]
    public class BaseApiController : Controller
    {
        internal readonly IHttpContextAccessor contextAccessor;

        /// <summary>
        /// This User hides the inherited Controller.User, so derived controllers see an ApiUser
        /// instead of a ClaimsPrincipal.
        /// </summary>
        public ApiUser User { get; set; }

        public BaseApiController(IHttpContextAccessor contextAccessor)
        {
            this.contextAccessor = contextAccessor;
            // Read once in the constructor: a missing "User" item gives null, while an item of
            // another type makes the cast throw.
            User = (ApiUser)this.contextAccessor.HttpContext.Items["User"];
        }
    }
}
