/*
 * Result of a POST request. A new instance has empty Data, an empty Cookie collection and a non-OK
 * status, so callers can read Cookie.Count without a null check.
 */
using System.Net;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class PostResponseModel
   {
      public PostResponseModel()
      {
         Data = string.Empty;
         Status = HttpStatusCode.RedirectMethod;
         Cookie = new CookieCollection();
      }

      public string Data { get; set; }
      public HttpStatusCode Status { get; set; }
      public CookieCollection Cookie { get; set; }
   }
}
