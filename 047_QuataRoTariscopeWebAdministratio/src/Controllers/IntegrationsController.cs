/*
 * Shows the integrations index page and tells the view, through ViewBag.IsWindows, whether the
 * server is running on Windows.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using System.Runtime.InteropServices;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    public class IntegrationsController : BaseManagementController
    {
        [Route("Integrations")]
        public IActionResult Index()
        {
            ViewBag.IsWindows = RuntimeInformation.IsOSPlatform(OSPlatform.Windows);
            return View();
        }
    }
}
