/*
 * Action filter that lets a request reach the action only for admins, or for the user whose name
 * equals what issueManager.GetIssueTypeManager returns for the action's ID argument. A refusal
 * sets status 403 and returns without calling next, so the action never runs and no context.Result
 * is set.
 */
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Managers;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class AccessIssue : System.Attribute, IAsyncActionFilter
  {
    const string DEVICE_QUERY_PARAM_NAME = "ID";
    private readonly UserManager<TariscopeUser> userManager;
    private readonly IssueManager issueManager;
    public AccessIssue(UserManager<TariscopeUser> userManager,
                                          IssueManager issueManager)
    {
      this.userManager = userManager;
      this.issueManager = issueManager;
    }
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      var User = await userManager.GetUserAsync(context.HttpContext.User);

      if (await userManager.IsInRoleAsync(User, "admin"))
      {
        await next();
      }
      else if (int.TryParse(context.ActionArguments[DEVICE_QUERY_PARAM_NAME].ToString(), out int ID))
      {
        if (context.HttpContext.User.Identity.Name == issueManager.GetIssueTypeManager(ID))
        {
          await next();
        }
        else
        {
          context.HttpContext.Response.StatusCode = 403;
        }
      }
      else
      {
        context.HttpContext.Response.StatusCode = 403;
      }
    }
  }
}
