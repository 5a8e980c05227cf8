/*
 * Returns call information for one subscriber through GET api/calls/info, after checking that each
 * filter value is present.
 */
using System;

using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;

using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.Api;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    /// <summary>
    /// With [ApiController] the framework answers 400 by itself when a value fails to bind, such as
    /// an unparsable fromdate, before CallsInfo runs.
    /// </summary>
    [Route("api/[controller]")]
    [ApiController]
    public class CallsController : BaseApiController
    {
        public CallsController(IHttpContextAccessor contextAccessor) : base(contextAccessor) 
        {

        }

        [HttpGet("info")]
        [Api("calls.info")]
        public IActionResult CallsInfo(int? id, string direction, DateTime? fromdate, DateTime? todate, int? pbxid)
        {
            // The parameters are nullable so that an absent value can be told apart from zero. The
            // checks run in order, so the first absent value decides the message.
            if (!id.HasValue)
                return BadRequest(new ApiErrorMessage<string>("Subscriber's ID is absent"));

            if (direction == null)
                return BadRequest(new ApiErrorMessage<string>("direction is absent"));

            if (!fromdate.HasValue)
                return BadRequest(new ApiErrorMessage<string>("fromDate is absent"));

            if (!todate.HasValue)
                return BadRequest(new ApiErrorMessage<string>("todate is absent"));

            if (!pbxid.HasValue)
                return BadRequest(new ApiErrorMessage<string>("pbxid is absent"));

            QuataRo.Tariscope.WebAdministration.Models.Api.Calls cs = new QuataRo.Tariscope.WebAdministration.Models.Api.Calls();
            // The nullable values are passed on as they are, with no range or date-order check
            // here.
            var Calls = cs.GetCallsInfo(id, direction, fromdate, todate, pbxid);
            return Ok(Calls);
        }
    }
}
