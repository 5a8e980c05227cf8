/*
 * Handles abonent top-ups through LiqPay and PayPal and records them as orders in the Tariscope
 * accounts. LiqPay takes two local steps: PlaceOrderLiqPay adds an order and returns its ID for
 * the LiqPayPaymentModel built by GetLiqPayModel, and CompleteOrderLiqPay later commits that order
 * with the payment ID. PayPal runs the other way round: PlaceOrderPayPal creates only a PayPal
 * order. CompleteOrderPayPal captures it and, once PayPal reports it completed, adds and commits a
 * local order in one go. PayPal outcomes come back in PayPalResultModel instead of being thrown.
 */
using PayPalCheckoutSdk.Core;
using PayPalCheckoutSdk.Orders;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Globalization;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    public class PersonalAreaPaymentsManager
    {
        /// <summary>
        /// Adds an order dated now for the amount with an empty string argument, a date one year
        /// ahead and the LiqPay label; the returned integer is the ID that CompleteOrderLiqPay
        /// later commits.
        /// </summary>
        public int PlaceOrderLiqPay(int AbonentID, decimal Amount)
        {
            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var accounts = Accounts.Instance(db);
                return accounts.AddOrder(AbonentID, DateTime.Now, Amount, string.Empty, DateTime.Now.AddDays(365), "LiqPay");
            }
        }

        public void CompleteOrderLiqPay(int ID, int PaymentID)
        {
            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var accounts = Accounts.Instance(db);
                // The text passed combines provider and payment ID, so payment 4567 is committed
                // with "LiqPay - 4567".
                accounts.CommitOrder(ID, DateTime.Now, $"LiqPay - {PaymentID}", "LiqPay", 5);
            }
        }

        /// <summary>
        /// Creates a PayPal order with CAPTURE intent for a single purchase unit in the configured
        /// currency, with both return and cancel URLs set to the public Tariscope URL. Nothing is
        /// written to the local database at this stage.
        /// </summary>
        public async Task<PayPalResultModel> PlaceOrderPayPal(int AbonentID, decimal Value)
        {
            var model = new PayPalResultModel();
            try
            {
                var orderRequest = new OrderRequest()
                {
                    CheckoutPaymentIntent = "CAPTURE",
                    PurchaseUnits = new System.Collections.Generic.List<PurchaseUnitRequest>()
                    {
                        new PurchaseUnitRequest()
                        {
                            // The amount is formatted with the invariant culture, so 10.5 is sent
                            // as "10.5" whatever the server locale.
                            AmountWithBreakdown = new AmountWithBreakdown()
                            {
                                CurrencyCode = PASettings.Instance.PayPalCurrency,
                                Value = Convert.ToString(Value, CultureInfo.InvariantCulture)
                            }
                        }
                    },
                    ApplicationContext = new ApplicationContext()
                        {
                            ReturnUrl = PASettings.Instance.TariscopePublicUrl,
                            CancelUrl = PASettings.Instance.TariscopePublicUrl,
                        }
                };
                var request = new OrdersCreateRequest();
                // return=representation asks PayPal to return the full order in the response body,
                // which Result<Order>() then reads.
                request.Prefer("return=representation");
                request.RequestBody(orderRequest);

                var response = await GetPayPalClient().Execute(request);

                // Only 201 Created counts as success; any other status becomes an exception object
                // carrying the status code.
                if (response.StatusCode == HttpStatusCode.Created)
                {
                    model.IsSuccess = true;
                    model.Order = response.Result<Order>();
                }
                else
                {
                    model.IsSuccess = false;
                    model.Exception = new Exception(string.Format(Resources.Resource.PayPalWrongStatusCode, response.StatusCode));
                }
            }
            catch (Exception ex)
            {
                // Network and SDK failures are logged with the abonent ID and returned in the
                // model instead of propagating to the caller.
                global::Logger.Error($"Unable create paymement for abonent id: {AbonentID}");
                global::Logger.Exception(ex);
                model.IsSuccess = false;
                model.Exception = ex;
            }
            return model;
        }

        /// <summary>
        /// Captures the PayPal order identified by OrderId and credits the abonent locally only
        /// when the capture answers 201 Created and the order status is COMPLETED.
        /// </summary>
        public async Task<PayPalResultModel> CompleteOrderPayPal(int AbonentID, string OrderId)
        {
            var model = new PayPalResultModel();
            try
            {
                var ordersCaptureRequest = new OrdersCaptureRequest(OrderId);
                ordersCaptureRequest.RequestBody(new OrderActionRequest());
                var response = await GetPayPalClient().Execute(ordersCaptureRequest);

                if (response.StatusCode == HttpStatusCode.Created)
                {
                    model.IsSuccess = true;
                    model.Order = response.Result<Order>();

                    if (model.Order.Status == "COMPLETED")
                    {
                        // All amounts are taken from the first capture of the first purchase unit
                        // and parsed with the invariant culture to match PayPal's dot-separated
                        // decimals.
                        var sum = decimal.Parse(model.Order.PurchaseUnits[0].Payments.Captures[0].SellerReceivableBreakdown.GrossAmount.Value, CultureInfo.InvariantCulture);
                        var fee = decimal.Parse(model.Order.PurchaseUnits[0].Payments.Captures[0].SellerReceivableBreakdown.PaypalFee.Value, CultureInfo.InvariantCulture);
                        var net = decimal.Parse(model.Order.PurchaseUnits[0].Payments.Captures[0].SellerReceivableBreakdown.NetAmount.Value, CultureInfo.InvariantCulture);

                        // With PayPalIsPayerPayFee set, the net amount is credited, otherwise the
                        // gross. For gross 100.00, fee 3.70 and net 96.30, the account gets 96.30
                        // with the setting on and 100.00 with it off.
                        var accountSum = PASettings.Instance.PayPalIsPayerPayFee ? net : sum;
                        // By this point the PayPal capture has already happened; a database
                        // failure is logged and reported as a failure carrying the
                        // PayPalAddTransactionError message.
                        try
                        {
                            using (var db = TariscopeSettings.Connection.GetConnection())
                            {
                                var accounts = Accounts.Instance(db);
                                // The local order is added and committed at once, and its text
                                // holds "PayPal - " followed by the PayPal order ID.
                                var orderId = accounts.AddOrder(AbonentID, DateTime.Now, accountSum, string.Empty, DateTime.Now.AddDays(365), "PayPal");
                                accounts.CommitOrder(orderId, DateTime.Now, "PayPal - " + OrderId, "PayPal", 5);
                            }
                        }
                        catch (Exception ex)
                        {
                            global::Logger.Exception(ex);
                            model.IsSuccess = false;
                            model.Exception = new Exception(Resources.Resource.PayPalAddTransactionError);
                        }
                    }
                    else
                    {
                        model.IsSuccess = false;
                        model.Exception = new Exception(string.Format(Resources.Resource.PayPalWrongStatusCode, model.Order.Status));
                    }
                }
                else
                {
                    model.IsSuccess = false;
                    model.Exception = new Exception(string.Format(Resources.Resource.PayPalWrongStatusCode, response.StatusCode));
                }
            }
            catch (Exception ex)
            {
                global::Logger.Error($"Unable capture paymement for abonent id: {AbonentID}");
                global::Logger.Exception(ex);
                model.IsSuccess = false;
                model.Exception = ex;
            }

            return model;
        }

        /// <summary>
        /// Copies the arguments into the LiqPay payload model; OrderID becomes a string because the
        /// payload field is text.
        /// </summary>
        public LiqPayPaymentModel GetLiqPayModel(string PublicKey, decimal Amount, string Currency, int OrderID, string Language, string ReturnUrl)
        {
            return new LiqPayPaymentModel()
            {
                public_key = PublicKey,
                amount = Amount,
                currency = Currency,
                order_id = OrderID.ToString(),
                language = Language,
                result_url = ReturnUrl
            };
        }

        /// <summary>
        /// Hashes the UTF-16 little-endian bytes of input with SHA-1 and returns the 20-byte digest
        /// as 40 lowercase hex characters, two per byte through the x2 format.
        /// </summary>
        public string SHA1(string input)
        {
            byte[] hash; 
            using (var sha = new SHA1CryptoServiceProvider())
                hash = sha.ComputeHash(Encoding.Unicode.GetBytes(input));
            var result = new StringBuilder();
            foreach (byte b in hash) {
                result.AppendFormat("{0:x2}", b);
            }
            return result.ToString();
        }

        /// <summary>
        /// Builds a new client on every call from the current settings, picking the sandbox or live
        /// environment with the same client ID and secret.
        /// </summary>
        private PayPalHttpClient GetPayPalClient()
        {
            if (PASettings.Instance.PayPalIsSandbox)
                return new PayPalHttpClient(new SandboxEnvironment(PASettings.Instance.PayPalClientId, PASettings.Instance.PayPalClientSecret));

           return new PayPalHttpClient(new LiveEnvironment(PASettings.Instance.PayPalClientId, PASettings.Instance.PayPalClientSecret));
        }

    }
}
