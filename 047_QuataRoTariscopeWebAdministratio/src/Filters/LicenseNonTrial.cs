/*
 * Action filter that refuses actions under a trial license with status 423 and skips the action,
 * unless IgnoreLicenseFilter is applied to it. Non-trial licenses pass straight through to the
 * action.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class LicenseNonTrial : System.Attribute, IAsyncActionFilter
  {
    private readonly LicenseService licenseService;
    public LicenseNonTrial(LicenseService licenseService) => this.licenseService = licenseService;
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      if (await licenseService.IsTrial())
      {
        if (context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) == null)
        {
          context.HttpContext.Response.StatusCode = 423;
          return;
        }
      }

      await next();
    }
  }
}
