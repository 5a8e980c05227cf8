/*
 * Rejects a request with a 401 JSON error unless Items["User"] holds an ApiUser, which
 * JwtMiddleware attaches only for a valid bearer token used from the IP address it names.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.DAL;
using System;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method)]
    public class JwtAuthorizeAttribute : Attribute, IAuthorizationFilter
    {
        public void OnAuthorization(AuthorizationFilterContext context)
        {
            object account = context.HttpContext.Items["User"];
            if (account is null || !(account is ApiUser))
                context.Result = new JsonResult(new { error = "Unauthorized" }) { StatusCode = 401 };
        }
    }
}
