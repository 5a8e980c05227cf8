/*
 * Action filter that runs an action only when LicenseService reports a provider license and no
 * IgnoreLicenseFilter is among the request's filters. Otherwise it sets status 404 and returns
 * without calling next, so the action does not execute.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
    /// <summary>
    /// Фильтр для выделенных страниц.
    /// Доступно не всем.
    /// </summary>
    public class LicenseProviderOnly : System.Attribute, IAsyncActionFilter
    {
        private readonly LicenseService licenseService;

        public LicenseProviderOnly(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
        {
            var isProvider = await licenseService.IsProvider();
            // Unlike LicenseOverflowGlobal, an IgnoreLicenseFilter here causes the 404 instead of
            // skipping the check.
            if (!isProvider || context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) != null)
            {
                context.HttpContext.Response.StatusCode = 404;
                return;
            }
            await next();
        }
    }
}
