/*
 * Authorization filter that redirects a request when the license is invalid, or when the running
 * version was released after the license's SupportTo date. License info is cached in static fields
 * shared by every instance and refreshed at most once every five minutes. LastCheck starts at
 * DateTime.MinValue, so the first request always loads it. Every request also gets a License
 * cookie of true or false. The redirect is skipped when IgnoreLicenseFilter is applied.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class LicenseFilter : System.Attribute, IAsyncAuthorizationFilter
  {
    private readonly LicenseService licenseService;
    public static DateTime LastCheck;
    static bool isValide;
    static DateTime SupportTo;
    public LicenseFilter(LicenseService licenseService) => this.licenseService = licenseService;
    public async Task OnAuthorizationAsync(AuthorizationFilterContext context)
    {
      if ((DateTime.Now - LastCheck).TotalMinutes > 5)
      {
        var parsed = await licenseService.GetInfoAsync();
        isValide = parsed.IsValid;
        SupportTo = parsed.SupportTo;
        LastCheck = DateTime.Now;
      }
      var resp = context.HttpContext.Response;
      var req = context.HttpContext.Request;
      // Requests whose cookies mark them as an abonent are sent to /PersonalArea/Error instead of
      // the License pages.
      bool isAbonent = req.Cookies.IsAbonent();

      if (!isValide)
      {
        resp.Cookies.Append("License", "false");

        if (context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) == null)
        {
          context.Result = new RedirectResult(req.Scheme + "://" + req.Host.ToString() + (isAbonent ? "/PersonalArea/Error" : "/License/BadKey"));
        }
      }
      else
      {
        resp.Cookies.Append("License", "true");

        if (VersionCheckerService.CurrentVersion.ReleaseDate > SupportTo)
        {
          if (context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) == null)
          {
            context.Result = new RedirectResult(req.Scheme + "://" + req.Host.ToString() + (isAbonent ? "/PersonalArea/Error" : "/License/ViolationOfRules"));
          }
        }
      }
    }
  }
}
