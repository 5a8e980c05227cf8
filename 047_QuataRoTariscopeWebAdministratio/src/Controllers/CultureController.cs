/*
 * Handles a POST that switches the site culture. A value listed in the configured server cultures
 * is saved in a "culture" cookie that lasts one year and is also written to the "WebCulture"
 * property over a new SQL connection. Any other value returns status 304 and changes nothing.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Controller responsible for changing the WebSite culture.
    /// </summary>
    public class CultureController : TariscopeController
    {
        /// <summary>
        /// Change site culture.
        /// </summary>
        /// <param name="culture">New culture.</param>
        /// <returns>Result.</returns>
        [HttpPost]
        public IActionResult ChangeCulture(string culture)
        {
            //Check if culture is valid.
            if (TariscopeSettings.Server.Cultures.Contains(culture))
                Response.Cookies.Append("culture", culture, new CookieOptions { Expires = DateTime.Now.AddYears(1) });
            else
                return new StatusCodeResult(304);


            //Update site culture for all users.
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                Properties.SetProperty(connection, "WebCulture", culture, "WebCulture");

            // This line runs only after the cookie is set and the property write has returned, so
            // an exception from the database step leaves no log entry.
            LogHelper.WriteStatus(User, this, $"Culture changed to '{culture}'");

            // The empty 200 reply marks success, unlike the 304 sent for an unknown culture.
            return Ok();
        }
    }
}
