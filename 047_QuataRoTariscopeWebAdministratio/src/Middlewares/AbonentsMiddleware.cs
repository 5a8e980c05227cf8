using System;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.IdentityModel.Tokens;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Services;

namespace QuataRo.Tariscope.WebAdministration.Middlewares
{
    /// <summary>
    /// Reads the subscriber's token from the ABONENT_AUTH_KEY cookie and, when it validates and
    /// was issued to the same client address, puts the subscriber into HttpContext.Items["User"]
    /// for the personal area.
    /// </summary>
    public class AbonentsMiddleware
    {
        private readonly RequestDelegate next;
        private readonly LicenseService licenseService;

        public AbonentsMiddleware(RequestDelegate next, LicenseService licenseService)
        {
            this.next = next;
            this.licenseService = licenseService;
        }

        /// <summary>
        /// The subscribers' manager is scoped, so it comes with each request.
        /// </summary>
        public async Task Invoke(HttpContext context, AbonentUsersManager abonentUsersManager)
        {
            // An API user set by JwtMiddleware is left in place.
            if (context.Items["User"] is null && context.Request.Cookies.TryGetValue(AbonentUsersManager.ABONENT_AUTH_KEY, out string token) && !string.IsNullOrWhiteSpace(token))
            {
                await AttachAbonentToContext(context, token, abonentUsersManager);
            }
            await next(context);
        }

        private async Task AttachAbonentToContext(HttpContext context, string token, AbonentUsersManager abonentUsersManager)
        {
            try
            {
                var tokenHandler = new JwtSecurityTokenHandler();
                // The issuer, audience and key are the ones AbonentUsersManager signs with.
                byte[] key = Encoding.ASCII.GetBytes(await licenseService.SerialKey());
                tokenHandler.ValidateToken(token, new TokenValidationParameters
                {
                    ValidateIssuerSigningKey = true,
                    IssuerSigningKey = new SymmetricSecurityKey(key) { CryptoProviderFactory = Helpers.SerialKeyCryptoProviderFactory.Instance },
                    ValidateIssuer = true,
                    ValidIssuer = "Example Vendor",
                    ValidateAudience = true,
                    ValidAudience = "Personal Area",
                    ClockSkew = TimeSpan.Zero
                }, out SecurityToken validatedToken);

                var jwtToken = (JwtSecurityToken)validatedToken;
                int abonentID = int.Parse(jwtToken.Claims.First(x => x.Type == "id").Value);
                string ipAddress = jwtToken.Claims.First(x => x.Type == "ip").Value;
                if (ipAddress == context.Connection.RemoteIpAddress?.ToString())
                {
                    context.Items["User"] = abonentUsersManager.Get(abonentID, false);
                }
            }
            catch
            {
                // An invalid or expired token leaves the request without a subscriber.
            }
        }
    }
}
