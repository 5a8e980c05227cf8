/*
 * Reads a bearer token from the Authorization header and, when it validates, puts the matching
 * ApiUser into Items["User"] for the API filters to check. The token must be signed with a key
 * made from the license serial key, carry the expected issuer and audience, be unexpired with no
 * clock skew, and name the caller's IP address. Any failure leaves Items["User"] unset and the
 * request continues, so rejection is left to the authorization filters.
 */
using System;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.Data.SqlClient;
using Microsoft.IdentityModel.Tokens;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Middlewares
{
    public class JwtMiddleware
    {
        private readonly LicenseService licenseService;
        private readonly RequestDelegate next;

        public JwtMiddleware(RequestDelegate next, LicenseService licenseService)
        {
            this.next = next;
            this.licenseService = licenseService;
        }

        public async Task Invoke(HttpContext context)
        {
            // Splitting on spaces with empty entries removed turns "Bearer  abc" into ["Bearer",
            // "abc"]. The scheme check is case-sensitive, and the last part is taken as the token.
            var authHeader = context.Request.Headers["Authorization"].FirstOrDefault()?.Split(' ', StringSplitOptions.RemoveEmptyEntries);

            if (authHeader != null && authHeader.Length > 1 && authHeader.First() == "Bearer")
            {
                await attachUserToContext(context, authHeader.Last());
            }

            await next(context);
        }

        private async Task attachUserToContext(HttpContext context, string token)
        {
            try
            {
                JwtSecurityTokenHandler tokenHandler = new JwtSecurityTokenHandler();
                string serialKey = await licenseService.SerialKey();
                // The signing key is the ASCII bytes of the serial key, and it is checked through
                // a custom crypto provider factory.
                byte[] key = Encoding.ASCII.GetBytes(serialKey);
                tokenHandler.ValidateToken(token, new TokenValidationParameters
                {
                    ValidateIssuerSigningKey = true,
                    IssuerSigningKey = new SymmetricSecurityKey(key) { CryptoProviderFactory = Helpers.SerialKeyCryptoProviderFactory.Instance },
                    ValidateIssuer = true,
                    ValidIssuer = "Example Vendor Ltd",
                    ValidateAudience = true,
                    ValidAudience = "Tariscope",
                    // set clockskew to zero so tokens expire exactly at token expiration time (instead of 5 minutes later)
                    ClockSkew = TimeSpan.Zero
                }, out SecurityToken validatedToken);

                var jwtToken = (JwtSecurityToken)validatedToken;
                // First throws when a claim is missing, and int.Parse throws on a non-number. The
                // catch swallows both, so no user is attached.
                var apiUserID = int.Parse(jwtToken.Claims.First(x => x.Type == "id").Value);
                var ipAddress = jwtToken.Claims.First(x => x.Type == "ip").Value;

                // The token is bound to the client IP, so a token used from any other address is
                // ignored.
                if (ipAddress == context.Connection.RemoteIpAddress.ToString())
                {
                    using (SqlConnection sqlConnection = TariscopeSettings.Connection.GetConnection())
                    {
                        context.Items["User"] = ApiUsers.Instance(sqlConnection).Details(apiUserID);
                    }
                }
            }
            catch { }
        }
    }
}
