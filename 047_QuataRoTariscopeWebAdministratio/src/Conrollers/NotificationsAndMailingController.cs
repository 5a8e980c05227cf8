/*
 * Edits and tests the outgoing mail settings stored in a configuration file at a configured path.
 * Index loads the file and decrypts it for the edit form. SaveProfile keeps the stored password
 * when the form sends a blank one, then encrypts and saves. SendTestMail sends a test message
 * built from the submitted form and logs the outcome.
 */
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Mailer;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    public class NotificationsAndMailingController : BaseManagementController
    {
        [Route("NotificationsAndMailing")]
        [HttpGet]
        public IActionResult Index()
        {
            var conf = ConfigurationLoader.Load<MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
            // The stored configuration holds the password encrypted; Decrypt is called so the form
            // receives the plain value.
            conf.Decrypt();
            return View("Index", conf);
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SaveProfile([FromForm] MailerConfiguration Conf)
        {
            // A blank password field means "keep the current one", so the saved value is decrypted
            // and copied into the posted settings before re-encryption.
            if (string.IsNullOrWhiteSpace(Conf.Password))
            {
                var OldConf = ConfigurationLoader.Load<MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                OldConf.Decrypt();
                Conf.Password = OldConf.Password;
            }
            // Encrypt must come after the password merge, or the copied plain password would be
            // saved as plain text.
            Conf.Encrypt();
            ConfigurationLoader.Save(TariscopeSettings.Configurations.MaileClientConfigPath, Conf);
            LogHelper.WriteStatus(this.User, this, "Save settings for notifications and mailing.");
            return Json(new { success = true });
        }

        [Authorize(Roles = "admin")]
        [HttpPost]
        public async Task<IActionResult> SendTestMail([FromForm] MailerConfiguration Conf)
        {
            var mailer = new Mailer.Mailer(Conf);
            // As in SaveProfile, a blank form password is filled from the stored configuration.
            if (string.IsNullOrWhiteSpace(Conf.Password))
            {
                var OldConf = ConfigurationLoader.Load<MailerConfiguration>(TariscopeSettings.Configurations.MaileClientConfigPath);
                OldConf.Decrypt();
                Conf.Password = OldConf.Password;
            }
            // The test goes to the address and subject typed in the form, with body text taken
            // from the resources.
            var result = await mailer.SendAsync(Conf.ToAddress, Conf.Subject, Resource.SentTestMessageText);
            if (result.IsSuccess)
            {
                LogHelper.WriteStatus(this.User, this, "Send test message - successfully.");
            }
            else
            {
                // The null-conditional chain writes "NaN" when the result carries no exception or
                // message.
                LogHelper.WriteStatus(this.User, this, $"Send test message - failure, message: {result?.Exception?.Message ?? "NaN"}");
            }
            // The client gets only the success flag; the failure detail goes to the status log.
            return Json(new { success = result.IsSuccess });
        }
    }
}
