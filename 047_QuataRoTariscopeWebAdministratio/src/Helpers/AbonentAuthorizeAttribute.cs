/*
 * Lets a controller or action run only when Items["User"] holds an Abonent. Any other user, or
 * none, is redirected to the login page with the current path as ReturnUrl, so the browser can
 * come back after signing in.
 */
using System;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method)]
    public class AbonentAuthorizeAttribute : Attribute, IAuthorizationFilter
    {
        public void OnAuthorization(AuthorizationFilterContext context)
        {
            object account = context.HttpContext.Items["User"];
            // A request to /PersonalArea without an Abonent gets
            // /Account/Login/?ReturnUrl=/PersonalArea. Setting context.Result stops the action
            // from running.
            if (account is null || !(account is Abonent))
                context.Result = new RedirectResult($"/Account/Login/?ReturnUrl={context.HttpContext.Request.Path}");
        }
    }
}
