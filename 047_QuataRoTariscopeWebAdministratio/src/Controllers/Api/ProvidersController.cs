/*
 * Lists providers for GET api/providers/list under the Api key providers.list.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.Api;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class ProvidersController : BaseApiController
    {
        public ProvidersController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        [HttpGet("list")]
        [Api("providers.list")]
        public IActionResult Index()
        {
            // The list comes from the model's GetProvidersList and is handed to Ok without further
            // shaping.
            QuataRo.Tariscope.WebAdministration.Models.Api.Providers providers = new QuataRo.Tariscope.WebAdministration.Models.Api.Providers();
            var Provider = providers.GetProvidersList();
            return Ok(Provider);
        }
    }
}
