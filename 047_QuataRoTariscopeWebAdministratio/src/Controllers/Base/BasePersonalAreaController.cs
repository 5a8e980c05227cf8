/*
 * Base for personal-area pages that run under AbonentAuthorize and the license filter and expose
 * the current Abonent as User.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Base
{
    [AbonentAuthorize]
    [TypeFilter(typeof(LicenseFilter))]
    public class BasePersonalAreaController : TariscopeController
    {
        internal readonly IHttpContextAccessor contextAccessor;

        public Abonent User { get; set; }

        public BasePersonalAreaController(IHttpContextAccessor contextAccessor)
        {
            this.contextAccessor = contextAccessor;
            // The Abonent is read from HttpContext.Items["User"] once, at construction. This User
            // hides Controller.User within derived controllers.
            User = (Abonent)this.contextAccessor.HttpContext.Items["User"];
        }
    }
}
