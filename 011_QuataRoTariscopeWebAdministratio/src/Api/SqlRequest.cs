/*
 * Holds the text of one query passed in a request.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SqlRequest
    {
        public string query { get; set; }
    }
}
