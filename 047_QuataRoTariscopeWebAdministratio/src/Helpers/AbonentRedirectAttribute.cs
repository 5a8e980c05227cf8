/*
 * Works the other way round from the login guard: when Items["User"] already holds an Abonent, the
 * request is redirected to /PersonalArea instead of reaching the action. Any other user, or none,
 * lets it through.
 */
using System;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method)]
    public class AbonentRedirectAttribute : Attribute, IAuthorizationFilter
    {
        public void OnAuthorization(AuthorizationFilterContext context)
        {
            object account = context.HttpContext.Items["User"];
            if (!(account is null) && (account is Abonent))
                context.Result = new RedirectResult("/PersonalArea");
        }
    }
}
