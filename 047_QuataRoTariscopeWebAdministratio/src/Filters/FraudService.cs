/*
 * Action filter that answers 404 and skips the action when licenseService.IsFraudIncluded reports
 * false, or when an IgnoreLicenseFilter is among the action's filters. Otherwise the action runs.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class FraudService : System.Attribute, IAsyncActionFilter
  {
    private readonly LicenseService licenseService;
    public FraudService(LicenseService licenseService) => this.licenseService = licenseService;
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      // The filter lookup compares exact runtime types, so a subclass of IgnoreLicenseFilter does
      // not match.
      if (!await licenseService.IsFraudIncluded() || context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) != null)
      {
        context.HttpContext.Response.StatusCode = 404;
        return;
      }

      await next();
    }
  }
}
