/*
 * Posts the rating request text, wrapped as the string value of a "request" field, to the given
 * address, and blocks until the response body has been read.
 */
using System.Net.Http;
using System.Text;
using Newtonsoft.Json;

namespace TaxRatingService.Rating
{
    /// <summary>
    /// Posts a rating request to the tax service address saved with the credentials.
    /// </summary>
    public class Request
    {
        private static readonly HttpClient client = new HttpClient();

        public string GetResponse(string request, string link)
        {
            var body = JsonConvert.SerializeObject(new { request });
            using (var content = new StringContent(body, Encoding.UTF8, "application/json"))
            using (var response = client.PostAsync(link, content).GetAwaiter().GetResult())
            {
                // A status outside 200–299 throws HttpRequestException here, so a failed call
                // never returns a body.
                response.EnsureSuccessStatusCode();
                return response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
            }
        }
    }
}
