// Stand-in for the PayPal checkout SDK (PayPalCheckoutSdk.Core), which is not served: a payment
// service, so this client talks to no server and answers every request as not paid
// (402 Payment Required, order status PAYER_ACTION_REQUIRED). Only the members the web server calls.
using System.Net;
using System.Threading.Tasks;
using PayPalCheckoutSdk.Orders;
using PayPalHttp;

namespace PayPalCheckoutSdk.Core
{
    public abstract class PayPalEnvironment
    {
        protected PayPalEnvironment(string clientId, string clientSecret)
        {
            ClientId = clientId;
            ClientSecret = clientSecret;
        }

        public string ClientId { get; }
        public string ClientSecret { get; }
    }

    public class SandboxEnvironment : PayPalEnvironment
    {
        public SandboxEnvironment(string clientId, string clientSecret) : base(clientId, clientSecret) { }
    }

    public class LiveEnvironment : PayPalEnvironment
    {
        public LiveEnvironment(string clientId, string clientSecret) : base(clientId, clientSecret) { }
    }

    public class PayPalHttpClient
    {
        public PayPalHttpClient(PayPalEnvironment environment)
        {
            Environment = environment;
        }

        public PayPalEnvironment Environment { get; }

        public Task<HttpResponse> Execute(HttpRequest request)
        {
            return Task.FromResult(new HttpResponse(HttpStatusCode.PaymentRequired,
                new Order { Id = request.OrderId, Status = "PAYER_ACTION_REQUIRED" }));
        }
    }
}
