/*
 * Action filter that hides actions from users in the "employee" role by answering 404 without
 * running the action. Every other user, including an unauthenticated one, passes through.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
    public class ManagementOnlyFilter : System.Attribute, IAsyncActionFilter
    {
        public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
        {
            // This literal must match TariscopeDatabaseInitializer.EMPLOYEE_ROLE, but nothing
            // links the two values.
            if(context.HttpContext.User.IsInRole("employee"))
            {
                context.HttpContext.Response.StatusCode = 404;
                return;
            }
            await next();
        }
    }
}
