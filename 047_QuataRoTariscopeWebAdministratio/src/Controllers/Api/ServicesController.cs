/*
 * Lists services for GET api/services/list under the Api key services.list.
 */
using System.Collections.Generic;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class ServicesController : BaseApiController
    {
        public ServicesController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        [HttpGet("list")]
        [Api("services.list")]
        public IActionResult List()
        {
            var services = new QuataRo.Tariscope.WebAdministration.Models.Api.Services();
            // Whatever GetServiseList returns is handed straight to Ok.
            return Ok(services.GetServiseList());
        }
    }
}
