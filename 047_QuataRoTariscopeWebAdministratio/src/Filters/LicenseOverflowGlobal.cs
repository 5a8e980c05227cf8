/*
 * Authorization filter that compares the number of abonents counted in the Tariscope database with
 * the amount the license allows. It redirects to /Account/Overflow when the count exceeds that
 * amount. The redirect is skipped when an IgnoreLicenseFilter is among the request's filters.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Filters
{
    public class LicenseOverflowGlobal : Attribute, IAsyncAuthorizationFilter
    {
        private readonly LicenseService licenseService;

        public LicenseOverflowGlobal(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        public async Task OnAuthorizationAsync(AuthorizationFilterContext context)
        {
            var isOk = await CheckCreateAbonent();
            if (!isOk)
            {
                // The type match is exact, so a subclass of IgnoreLicenseFilter is not recognised.
                // Leaving context.Result null lets the request continue.
                var hasIgnore = context.Filters.FirstOrDefault(x => x.GetType() == typeof(IgnoreLicenseFilter)) != null;
                if (!hasIgnore)
                {
                    var request = context.HttpContext.Request;
                    // The absolute URL is built from the current request's scheme and host, so the
                    // redirect stays on the same site and port.
                    context.Result = new RedirectResult(request.Scheme + "://" + request.Host.ToString() + "/Account/Overflow");
                }
            }
        }

        public async Task<bool> CheckCreateAbonent()
        {
            TariscopeInfo info = await licenseService.GetInfoAsync();
            var isProvider = info.IsProvider;
            var amount = 0;
            var amountInternal = info.AbonentsAmount;
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var dbAbonents = Abonents.Instance(connection);
                try
                {
                    // A provider license selects CalculateAmountPro. If counting throws, amount
                    // stays 0 and the check passes.
                    amount = isProvider ? dbAbonents.CalculateAmountPro() : dbAbonents.CalculateAmount();
                }
                catch {}
            }
            // An equal count is allowed: with a licensed amount of 100, a count of 100 returns
            // true and a count of 101 returns false.
            return amount <= amountInternal;
        }
    }
}
