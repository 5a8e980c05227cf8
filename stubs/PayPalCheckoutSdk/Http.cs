// Stand-in for the PayPal HTTP layer (PayPalHttp), which is not served: a request carries its body,
// a response its status code and result. Only the members the web server calls.
using System.Net;

namespace PayPalHttp
{
    public abstract class HttpRequest
    {
        public object Body { get; private set; }

        public string OrderId { get; protected set; }

        public string PreferHeader { get; private set; }

        public void Prefer(string prefer)
        {
            PreferHeader = prefer;
        }

        public void RequestBody(object body)
        {
            Body = body;
        }
    }

    public class HttpResponse
    {
        private readonly object result;

        public HttpResponse(HttpStatusCode statusCode, object result)
        {
            StatusCode = statusCode;
            this.result = result;
        }

        public HttpStatusCode StatusCode { get; }

        public T Result<T>()
        {
            return (T)result;
        }
    }
}
