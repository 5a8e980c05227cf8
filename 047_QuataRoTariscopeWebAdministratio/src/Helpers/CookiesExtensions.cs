/*
 * Tells whether the request carries a TS.AB.Session cookie; only its presence counts, not its
 * value.
 */
using Microsoft.AspNetCore.Http;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    public static class CookiesExtensions
    {
        public static bool IsAbonent(this IRequestCookieCollection cookies)
        {
            return cookies["TS.AB.Session"] != null;
        }
    }
}
