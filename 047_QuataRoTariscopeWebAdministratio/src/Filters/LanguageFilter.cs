/*
 * Resource filter that sets the thread's culture and UI culture from the culture cookie. It
 * defaults to en-US and writes that cookie when the request has none. It does this both before and
 * after the rest of the pipeline. A culture name that CultureInfo does not recognize throws
 * CultureNotFoundException.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using System.Globalization;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class LanguageFilter : System.Attribute, IResourceFilter
  {
    public void OnResourceExecuted(ResourceExecutedContext context)
    {
      string culture = "en-US";
      string cookieLang = context.HttpContext.Request.Cookies["culture"];

      if (!string.IsNullOrEmpty(cookieLang))
      {
        culture = cookieLang;
      }
      else
      {
        // Response cookies can only be added before headers are sent, so the append is deferred to
        // OnStarting and skipped entirely once the response has started.
        if (!context.HttpContext.Response.HasStarted)
        {
          context.HttpContext.Response.OnStarting(
            (object state) =>
            {
              context.HttpContext.Response.Cookies.Append("culture", culture);
              return Task.FromResult(0);
            }, null);
        }
      }

      CultureInfo.CurrentCulture = new CultureInfo(culture);
      CultureInfo.CurrentUICulture = new CultureInfo(culture);
    }

    public void OnResourceExecuting(ResourceExecutingContext context)
    {
      string culture = "en-US";
      string cookieLang = context.HttpContext.Request.Cookies["culture"];

      if (!string.IsNullOrEmpty(cookieLang))
      {
        culture = cookieLang;
      }
      else
      {
        context.HttpContext.Response.Cookies.Append("culture", culture);
      }

      CultureInfo.CurrentCulture = new CultureInfo(culture);
      CultureInfo.CurrentUICulture = new CultureInfo(culture);
    }
  }
}
