/*
 * Serves the admin-only pages and endpoints that configure and control the 3CX integration.
 * Settings go through SettingsManager, credentials through CredentialsManager, and the running
 * state through the static TCXIntegrationHostedService. Run and Stop first save the IsOn flag in
 * the stored settings and then start or stop the hosted service. CheckConnection tests the host,
 * port and database posted from the form without saving anything.
 */
using System;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers;
using QuataRo.Tariscope.WebAdministration.TCX.Integration.Models;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [Authorize(Roles = "admin")]
    public class Integration3CXController : BaseManagementController
    {
        [Route("Integrations/TCX")]
        public IActionResult TCX()
        {
            // The status page shows whether the hosted service is running now, which is read from
            // the service and not from the saved settings.
            ViewBag.IsOn = TCXIntegrationHostedService.IsOn;
            return View("~/Views/Integrations/List/TCX.cshtml");
        }

        [Route("Integrations/TCX/Settings")]
        public IActionResult TSettingsCX()
        {
            return View("~/Views/Integrations/List/Additional/TCXSettings.cshtml", SettingsManager.Load());
        }

        [Route("Integrations/TCX/Settings"), HttpPost]
        public IActionResult TSettingsCX(TCX.Integration.Models.Settings model, [FromForm] string Username, string Password)
        {
            SettingsManager.Save(model);
            LogHelper.WriteStatus(User, this, "3CX integration settings updated.");
            // Credentials change only when both fields are non-blank, so leaving either field
            // empty keeps the stored username and password.
            if(!string.IsNullOrWhiteSpace(Username) && !string.IsNullOrWhiteSpace(Password))
            {
                CredentialsManager.UpdateCredentials(Username, Password);
                LogHelper.WriteStatus(User, this, "3CX integration credentials updated.");
            }
            return RedirectToAction(nameof(TCX));
        }

        [Route("Integrations/TCX/CheckConnection"), HttpPost]
        public IActionResult CheckConnection()
        {
            // If the port is missing or not a number, TryParse leaves int_port at 0 and that value
            // is passed to the check.
            int.TryParse(Request.Form["port"], out int int_port);

            string username = Request.Form["username"];
            string password = Request.Form["password"];
            // A blank username or password in the form makes the check use the stored credentials
            // as a pair, so the user can test without typing the password again.
            if(string.IsNullOrWhiteSpace(username) || string.IsNullOrWhiteSpace(password))
            {
                (username, password) = CredentialsManager.GetCredentialsOld();
            }

            bool isOk = ConnectionManager.CheckConnection(Request.Form["host"], int_port, username, password, Request.Form["dbname"]);

            return Json(new { IsOk = isOk });
        }

        [Route("Integrations/TCX/Run"), HttpPost]
        public IActionResult Run()
        {
            // Settings are loaded, changed and saved before the service starts, so the other
            // settings stay as they were and only IsOn is set to true.
            TCX.Integration.Models.Settings settings = SettingsManager.Load();
            settings.IsOn = true;
            SettingsManager.Save(settings);

            TCXIntegrationHostedService.Start();
            return Json(new { Success = true });
        }

        [Route("Integrations/TCX/Stop"), HttpPost]
        public IActionResult Stop()
        {
            // This mirrors Run: IsOn is saved as false first, then the running service is stopped.
            TCX.Integration.Models.Settings settings = SettingsManager.Load();
            settings.IsOn = false;
            SettingsManager.Save(settings);

            TCXIntegrationHostedService.Stop();
            return Json(new { Success = true });
        }
    }
}
