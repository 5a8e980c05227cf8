/*
 * Exchanges a username and password for an AuthenticateResponse from ApiUsersManager, sent as JSON
 * or, on the typed route, as XML. The class derives from ControllerBase, not BaseApiController, so
 * the JWT and license attributes on that base class are not applied here.
 */
using System.Threading.Tasks;

using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Services;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class AuthController : ControllerBase
    {
        private readonly ApiUsersManager apiUsersManager;

        public AuthController(ApiUsersManager apiUsersManager)
        {
            this.apiUsersManager = apiUsersManager;
        }

        [HttpPost]
        public async Task<IActionResult> Post([FromBody] AuthenticateRequest model)
        {
            var response = await GetPost(model);
            // A null response from Authenticate means the credentials were rejected. A sign-in is
            // logged with the username and remote IP only when it succeeds.
            if (response is null)
                return BadRequest(new ApiErrorMessage<string>("Username or password is incorrect"));
            
            Logger.Status($"[API, {model.username} ({Request.HttpContext.Connection.RemoteIpAddress})] Sign In.");
            return Ok(response);
        }

        [HttpPost("{type}")]
        public async Task<IActionResult> Post([FromBody] AuthenticateRequest model, OutputType type = OutputType.json)
        {
            var response = await GetPost(model);
            if (response is null)
                return BadRequest(new ApiErrorMessage<string>("Username or password is incorrect"));

            Logger.Status($"[API, {model.username} ({Request.HttpContext.Connection.RemoteIpAddress})] Sign In.");
            switch (type)
            {
                case OutputType.json:
                default:
                    return Ok(response);
                case OutputType.xml:
                    return Ok(response.ToXml());
            }
        }

        #region Private methods

        /// <summary>
        /// Both Post overloads go through here and pass the caller's remote IP address as a string
        /// to Authenticate.
        /// </summary>
        [NonAction]
        private Task<AuthenticateResponse> GetPost(AuthenticateRequest model)
            => apiUsersManager.Authenticate(model, HttpContext.Connection.RemoteIpAddress.ToString());

        #endregion
    }
}
