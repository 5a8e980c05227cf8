/*
 * Returns the claims stored for the calling API user, as JSON or, on the typed route, as XML.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Settings;

using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class ClaimsController : BaseApiController
    {
        public ClaimsController(IHttpContextAccessor contextAccessor) : base(contextAccessor) { }

        [HttpGet]
        public IActionResult Get()
        {
            // User is the ApiUser that BaseApiController reads from the request items. The
            // username and remote IP are logged before the claims are loaded.
            Logger.Status($"[API, {User.Username} ({Request.HttpContext.Connection.RemoteIpAddress})] claims - allowed");
            return Ok(GetClaims());
        }

        [HttpGet("{type}")]
        public IActionResult Get(OutputType type = OutputType.json)
        {
            Logger.Status($"[API, {User.Username} ({Request.HttpContext.Connection.RemoteIpAddress})] claims - allowed");
            var claims = GetClaims();
            switch (type)
            {
                case OutputType.json:
                default:
                    return Ok(claims);
                case OutputType.xml:
                    return Ok(claims.ToXml());
            }
        }

        #region Private methods

        [NonAction]
        private List<string> GetClaims()
        {
            using var connection = TariscopeSettings.Connection.GetConnection();
            // Claims are looked up by User.ID on a connection that is disposed when the method
            // returns.
            return ApiUsers.Instance(connection).GetClaims(User.ID);
        }

        #endregion
    }
}
