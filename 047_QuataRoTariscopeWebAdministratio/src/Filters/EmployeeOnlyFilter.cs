/*
 * Action filter that hides actions from anyone without the employee role by answering 404 instead
 * of running the action. The role is read from the request's claims principal.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class EmployeeOnlyFilter : System.Attribute, IAsyncActionFilter
  {
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      if (!context.HttpContext.User.IsInRole("employee"))
      {
        context.HttpContext.Response.StatusCode = 404;
        return;
      }

      await next();
    }
  }
}
