/*
 * Runs the SQL text from the request body through the injected SQLManager and returns its messages
 * and result tables as JSON, or on the typed route as XML. GetSql splits the text into queries,
 * sets the cancellation token, executes the queries and serializes a SqlResponse.
 */
using System.Threading.Tasks;

using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;

using Newtonsoft.Json;

using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Api;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Controllers.Api
{
    [Route("api/[controller]")]
    public class SqlController : BaseApiController
    {
        private readonly SQLManager sQLManager;

        public SqlController(SQLManager sQLManager, IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            this.sQLManager = sQLManager;
        }

        [HttpPost]
        [Api("sql")]
        public async Task<IActionResult> Post([FromBody] SqlRequest model)
        {
            var response = await GetSql(model);
            // Content sends the serialized string as is, labelled application/json.
            return Content(response, "application/json");
        }

        [HttpPost("{type}")]
        [Api("sql")]
        public async Task<IActionResult> Post([FromBody] SqlRequest model, OutputType type = OutputType.json)
        {
            var response = await GetSql(model);
            switch (type)
            {
                case OutputType.json:
                default:
                    // Here Ok receives the string, so the JSON text goes out without the explicit
                    // application/json type used by the untyped route. For xml, that JSON string
                    // is passed to ToXml.
                    return Ok(response);
                case OutputType.xml:
                    return Ok(response.ToXml());
            }
        }

        private async Task<string> GetSql(SqlRequest model)
        {
            var listOfQueries = sQLManager.GetQueries(model.query);
            // SetCancelationToken is called on each request before Execute.
            sQLManager.SetCancelationToken();

            var result = await sQLManager.Execute(listOfQueries);

            // Null Messages or HTMLTables are replaced with empty lists, so the response always
            // carries both members.
            var response = new SqlResponse(result.Messages ?? new System.Collections.Generic.List<string>(),
                result.HTMLTables ?? new System.Collections.Generic.List<string[,]>());

            return JsonConvert.SerializeObject(response);
        }
    }
}
