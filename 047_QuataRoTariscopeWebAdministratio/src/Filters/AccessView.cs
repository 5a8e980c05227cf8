/*
 * Action filter that admits admins, and otherwise only a user whose Email equals the OwnerName
 * query-string value. Anyone else gets status 403 and the action is not invoked.
 */
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
    public class AccessView: System.Attribute, IAsyncActionFilter
    {
      const string OWNER_NAME_QUERY_PARAM_NAME = "OwnerName";
      private readonly UserManager<TariscopeUser> userManager;
      public AccessView(UserManager<TariscopeUser> userManager) => this.userManager = userManager;
      public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
      {
        var request = context.HttpContext.Request;
        var User = await userManager.GetUserAsync(context.HttpContext.User);

        if (await userManager.IsInRoleAsync(User, "admin"))
        {
          await next();
        }
        else if (request.Query[OWNER_NAME_QUERY_PARAM_NAME].ToString() == User.Email)
        {
          await next();
        }
        else
        {
          context.HttpContext.Response.StatusCode = 403;
        }
      }
    }
}
