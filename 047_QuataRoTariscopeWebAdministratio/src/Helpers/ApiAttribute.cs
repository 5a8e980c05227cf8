/*
 * Guards an API method by a named claim. The request passes only when Name is not blank,
 * Items["User"] holds an ApiUser, and the database says that user has the claim. Both outcomes are
 * logged with the username, client address and claim name, and a refusal ends the request with a
 * 403 JSON body.
 */
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    [AttributeUsage(AttributeTargets.Method)]
    public class ApiAttribute : Attribute, IAsyncAuthorizationFilter
    {
        public string Name { get; private set; }

        public ApiAttribute(string Name)
        {
            this.Name = Name;
        }

        public Task OnAuthorizationAsync(AuthorizationFilterContext context)
        {
            // The direct cast expects Items["User"] to be either null or an ApiUser, as
            // JwtMiddleware stores it.
            ApiUser apiUser = (ApiUser)context.HttpContext.Items["User"];

            if (!string.IsNullOrWhiteSpace(Name))
            {
                if (apiUser != null)
                {
                    using (var sqlConnection = TariscopeSettings.Connection.GetConnection())
                    {
                        if (ApiUsers.Instance(sqlConnection).HasClaim(apiUser.ID, Name))
                        {
                            Logger.Status(string.Format("[API, {0} ({1})] {2} - allowed", apiUser.Username, context.HttpContext.Connection.RemoteIpAddress, Name));
                            return Task.CompletedTask;
                        }
                    }
                }
            }

            // Every path that did not return above ends here, including a blank Name. apiUser?.
            // keeps the log line working when no user is attached.
            Logger.Status(string.Format("[API, {0} ({1})] {2} - is not allowed", apiUser?.Username, context.HttpContext.Connection.RemoteIpAddress, Name));
            context.Result = new JsonResult(new { error = "Forbidden method" }) { StatusCode = 403 };

            return Task.CompletedTask;
        }
    }
}
