/*
 * GetUserId returns the fixed string "user" and does not read the claims.
 */
using System.Security.Claims;

namespace QuataRo.Tariscope.WebAdministration.Models.Helpers
{
    public static class IdentityHelper
    {
        public static string GetUserId(ClaimsPrincipal claims)
        {
            return "user";
        }
    }
}
