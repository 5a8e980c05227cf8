/*
 * Opens the personal area by checking the license, then redirecting to the configured default
 * route; also serves an empty placeholder view.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaController : BasePersonalAreaController
    {
        private readonly LicenseService licenseService;
        public PersonalAreaController(IHttpContextAccessor contextAccessor, LicenseService licenseService) : base(contextAccessor)
        {
            this.licenseService = licenseService;
        }

        [Route("PersonalArea")]
        public async Task<IActionResult> Index()
        {
            bool isProvider = await licenseService.IsProvider();
            // When the license is not a provider license, EnableAccount is switched off on the
            // shared PASettings instance, so the change reaches every later request; nothing here
            // sets it back to true.
            if (!isProvider)
            {
                PASettings.Instance.EnableAccount = false;
            }
             
            // The redirect runs after the flag update, so the flag is already set when the target
            // page is requested.
            return Redirect(PASettings.Instance.DefaultRoute);
        }

        [Route("PersonalArea/Empty")]
        public IActionResult Empty()
        {
            return View();
        }
    }
}
