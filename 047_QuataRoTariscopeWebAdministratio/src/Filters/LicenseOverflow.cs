/*
 * Action filter that admits the action only while the current subscriber count does not exceed the
 * license's AbonentsAmount, and answers 402 otherwise. CheckCreateAbonent loads the license info,
 * counts subscribers through the DAL on a new connection, and compares the two.
 */
using Microsoft.AspNetCore.Mvc.Filters;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
  public class LicenseOverflow : System.Attribute, IAsyncActionFilter
  {
    private readonly LicenseService licenseService;
    public LicenseOverflow(LicenseService licenseService) => this.licenseService = licenseService;
    public async Task OnActionExecutionAsync(ActionExecutingContext context, ActionExecutionDelegate next)
    {
      if (await CheckCreateAbonent())
      {
        await next();
      }
      else
      {
        context.HttpContext.Response.StatusCode = 402;
      }
    }

    public async Task<bool> CheckCreateAbonent()
    {
      TariscopeInfo lInfo = await licenseService.GetInfoAsync();
      var isProvider = lInfo.IsProvider;
      int AmountNow = 0;
      int AmountMax = lInfo.AbonentsAmount;
      using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
      {
        Abonents abon = Abonents.Instance(conn);
        try
        {
          // Provider licenses are counted with CalculateAmountPro. If counting throws, the error
          // is swallowed and AmountNow stays 0, so the check passes.
          AmountNow = isProvider ? abon.CalculateAmountPro() : abon.CalculateAmount();
        }
        catch { }
      }
      // Equality passes: with a limit of 100, a count of 100 is allowed and 101 is refused.
      return (AmountNow <= AmountMax);
    }
  }
}
