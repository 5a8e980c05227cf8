// Stand-in for the PayPal checkout SDK order types (PayPalCheckoutSdk.Orders), which is not served:
// plain data holders with only the members the web server reads or sets.
using System.Collections.Generic;
using PayPalHttp;

namespace PayPalCheckoutSdk.Orders
{
    public class Money
    {
        public string CurrencyCode { get; set; }
        public string Value { get; set; }
    }

    public class AmountWithBreakdown
    {
        public string CurrencyCode { get; set; }
        public string Value { get; set; }
    }

    public class ApplicationContext
    {
        public string ReturnUrl { get; set; }
        public string CancelUrl { get; set; }
    }

    public class PurchaseUnitRequest
    {
        public AmountWithBreakdown AmountWithBreakdown { get; set; }
    }

    public class OrderRequest
    {
        public string CheckoutPaymentIntent { get; set; }
        public List<PurchaseUnitRequest> PurchaseUnits { get; set; }
        public ApplicationContext ApplicationContext { get; set; }
    }

    public class OrderActionRequest
    {
    }

    public class MerchantReceivableBreakdown
    {
        public Money GrossAmount { get; set; }
        public Money PaypalFee { get; set; }
        public Money NetAmount { get; set; }
    }

    public class Capture
    {
        public string Id { get; set; }
        public string Status { get; set; }
        public MerchantReceivableBreakdown SellerReceivableBreakdown { get; set; }
    }

    public class PaymentCollection
    {
        public List<Capture> Captures { get; set; } = new List<Capture>();
    }

    public class PurchaseUnit
    {
        public PaymentCollection Payments { get; set; }
    }

    public class Order
    {
        public string Id { get; set; }
        public string Status { get; set; }
        public List<PurchaseUnit> PurchaseUnits { get; set; } = new List<PurchaseUnit>();
    }

    /// <summary>
    /// No path or HTTP method is set on these requests, unlike the SDK's order requests, which
    /// target the orders endpoint. The stub client sends nothing and reads only OrderId from them.
    /// </summary>
    public class OrdersCreateRequest : HttpRequest
    {
    }

    public class OrdersCaptureRequest : HttpRequest
    {
        public OrdersCaptureRequest(string orderId)
        {
            OrderId = orderId;
        }
    }
}
