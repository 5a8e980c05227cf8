using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.Api;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    /// <summary>
    /// Every route sits under api/tariffs. These actions build their models without a connection
    /// from this controller.
    /// </summary>
    [Route("api/[controller]")]
    public class TariffsController : BaseApiController
    {
        public TariffsController(IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
        }
        /// <summary>
        /// Tariffs - Get a list of rate plans.
        /// </summary>
        /// <returns>Json list of SubPlanesModel.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /Tariffs/plans
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns a Json list of SubPlanesModel.</response>
        /// <response code="400">If an error occurred during the request process.</response>

        [Api("tariffs.plans")]
        [HttpGet("plans")]
        public IActionResult Plans()
        {
            Plans ratePlans = new();
            // No paging or filtering is applied here, so the whole plan list is returned.
            return Ok(ratePlans.GetPlanList());
        }
        /// <summary>
        /// Tariffs - Get the detailed information about a tariffs.
        /// </summary>
        /// <param name="providerid">Provider ID</param>
        /// <param name="planid">Rate plan ID.</param>
        /// <param name="rateid">Rate ID.</param>
        /// <returns>Json with TariffsModel parameters.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /Tariffs/details
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns TariffsModel parameters.</response>
        /// <response code="400">If an error occurred during the request process.</response>

        [Api("tariffs.details")]
        [HttpGet("details")]
        public IActionResult Details(int? providerid, int? planid, int? rateid)
        {
            // Only the provider is required. A null planid or rateid is passed on to
            // GetTariffsList as it is.
            if (providerid == null)
                return BadRequest("Provider ID is absent");
            Tariffs tariffs = new();
            return Ok(tariffs.GetTariffsList(providerid, planid, rateid));
        }

        /// <summary>
        /// Tariffs - Get the parameters of the structure of the time tariffs.
        /// </summary>
        /// <returns>Json with TimeTariff parameters.</returns>
        /// <remarks>
        /// Sample request:
        ///
        ///    GET /Tariffs/time
        ///
        /// </remarks>
        /// <response code="200">If the request was successful, returns TimeTariff parameters.</response>
        /// <response code="400">If an error occurred during the request process.</response>
        
        [Api("tariffs.time")]
        [HttpGet("time")]
        public IActionResult Time(int parametersid)
        {
            TimeTariff timeTariff = new();
            // A missing parametersid binds to 0 and is passed on without validation.
            return Ok(timeTariff.GetTimeTariff(parametersid));
        }
    }
}
