/*
 * Writes status and security log entries tagged with the current controller and the acting user.
 * The WriteStatus overloads differ only in how the user appears in the bracketed prefix: as name
 * and id, as identity name, as a plain email string, or as a dash when there is no user. The two
 * security writers check a settings flag first and write nothing when it is off.
 */
using System.Security.Claims;

using Microsoft.AspNetCore.Mvc;

using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

namespace QuataRo.Tariscope.WebAdministration.Helpers
{
    static public class LogHelper
    {
        /// <summary>
        /// The prefix holds the route's controller value, then the user name followed by "(id: N)",
        /// all inside brackets, ahead of the status text.
        /// </summary>
        public static void WriteStatus(this Abonent User, Controller c, string Status) => Logger.Status($"[{c.ControllerContext.RouteData.Values["controller"]}, {User.Name} (id: {User.ID})] {Status}");

        public static void WriteStatus(this ClaimsPrincipal User, Controller c, string Status) => Logger.Status($"[{c.ControllerContext.RouteData.Values["controller"]}, {User.Identity.Name}] {Status}");

        public static void WriteStatus(this string UserEmail, Controller c, string Status) => Logger.Status($"[{c.ControllerContext.RouteData.Values["controller"]}, {UserEmail}] {Status}");

        public static void WriteStatus(this Controller c, string Status) => Logger.Status($"[{c.ControllerContext.RouteData.Values["controller"]}, -] {Status}");

        public static void WriteSecurityAuthStatus(this Controller c, string message , string ip)
        {
            if (!Settings.TariscopeSettings.Logs.IsEnabledAuthorizationInfoLog) return;
            SimpleEncryption.SecurityFile.Write(Settings.TariscopeSettings.Logs.AuthorizationInfoLog, message ,ip);
        }


        /// <summary>
        /// Records which controller and which identity cleared a log, together with the given ip.
        /// </summary>
        public static void WriteSecurityLogStatus(this ClaimsPrincipal User, Controller c, string ip)
        {
            if (!Settings.TariscopeSettings.Logs.IsEnabledClearLogInfoLog) return;
            SimpleEncryption.SecurityFile.Write(Settings.TariscopeSettings.Logs.ClearLogInfoLog, $"Log cleared in {c.ControllerContext.RouteData.Values["controller"]} by {User.Identity.Name}" ,ip);
        }
    }
}
