/*
 * Marker filter that only calls next. The license filters look for its exact type in
 * context.Filters to decide whether to skip their checks.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class IgnoreLicenseFilter : System.Attribute, IAsyncActionFilter
  {
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next) => await next();
  }
}
