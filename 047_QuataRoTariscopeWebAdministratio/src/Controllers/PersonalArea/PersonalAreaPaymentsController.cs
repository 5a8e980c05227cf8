/*
 * Runs the personal-area payment pages for two providers, LiqPay and PayPal, through
 * PersonalAreaPaymentsManager. For LiqPay, step 2 places an order and receives an integer number
 * for it. It serializes the manager's payment model to JSON, base64-encodes it, signs it with the
 * private key and hands data and signature to the Step2 view. Step 3 gets data and signature back,
 * recomputes the signature and completes the order by its order_id. For PayPal, CreateOrder places
 * the order and returns its ID as JSON, CaptureOrder completes it, and Result picks the Success or
 * Error view.
 */
using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

#nullable enable
namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaPaymentsController : BasePersonalAreaController
    {
        private readonly PersonalAreaPaymentsManager personalAreaPaymentsManager;

        public PersonalAreaPaymentsController(PersonalAreaPaymentsManager personalAreaPaymentsManager, IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            this.personalAreaPaymentsManager = personalAreaPaymentsManager;
        }

        [Route("PersonalArea/Payment")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("PersonalArea/Payment/LiqPay/1")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult LiqPayStep1()
        {
            return PartialView("LiqPay/Step1");
        }

        [Route("PersonalArea/Payment/LiqPay/2/{Amount:decimal}")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult LiqPayStep2(decimal Amount)
        {
            // Lower-case two-letter language code of the current culture, such as "en" for en-US;
            // it goes into the payment model and to the view.
            string str = CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower();
            // The returned integer becomes the order id inside the model; LiqPayStep3 later parses
            // order_id back to an int for CompleteOrderLiqPay.
            int num = this.personalAreaPaymentsManager.PlaceOrderLiqPay(this.User.ID, Amount);
            var instance = PASettings.Instance;
            // Setting Path on the UriBuilder replaces any path already in TariscopePublicUrl
            // rather than appending to it, so the return URL always points at the LiqPayStep3
            // route.
            LiqPayPaymentModel liqPayModel = this.personalAreaPaymentsManager.GetLiqPayModel(instance.LiqPayPublicKey, Amount, instance.LiqPayCurrency, num, str, new UriBuilder(instance.TariscopePublicUrl)
            {
                Path = "/PersonalArea/Payment/LiqPay/3"
            }.Uri.ToString());
            string s = JsonConvert.SerializeObject((object)liqPayModel);
            // This base64 string is both the payload sent to the view and the exact text that gets
            // signed, so it must not be changed after signing.
            string str1 = Convert.ToBase64String(Encoding.ASCII.GetBytes(s));
            // Signature is base64(SHA1(privateKey + data + privateKey)). LiqPayStep3 recomputes
            // the same formula, so the two must stay identical or every callback will fail.
            string str2 = Convert.ToBase64String(SHA1.Create().ComputeHash(Encoding.ASCII.GetBytes(instance.LiqPayPrivateKey + str1 + instance.LiqPayPrivateKey)));
            ViewBag.Data = (object)str1;
            ViewBag.Signature = (object)str2;
            ViewBag.Language = (object)str;
            ViewBag.Amount = (dynamic)Amount;
            LogHelper.WriteStatus(this.User, (Controller)this, string.Format("Created a payment (LiqPay) - {0}", (object)Amount));
            return PartialView("LiqPay/Step2");
        }

        [Route("PersonalArea/Payment/LiqPay/3")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult LiqPayStep3(string? data, string signature)
        {
            // The hash is taken over the data string exactly as received, before decoding, and
            // compared to signature by ordinary string equality.
            string base64String = Convert.ToBase64String(SHA1.Create().ComputeHash(Encoding.ASCII.GetBytes(PASettings.Instance.LiqPayPrivateKey + data + PASettings.Instance.LiqPayPrivateKey)));
            if (base64String == signature)
            {
                string js = Encoding.ASCII.GetString(Convert.FromBase64String(data));
                LiqPayResponseModel responseModel = JsonConvert.DeserializeObject<LiqPayResponseModel>(js);
                // A correctly signed response whose status is anything other than "success" still
                // ends in the Error view without completing the order.
                if (responseModel.status == "success")
                {
                    // int.Parse throws if order_id is not an integer string.
                    this.personalAreaPaymentsManager.CompleteOrderLiqPay(int.Parse(responseModel.order_id), responseModel.payment_id);
                    LogHelper.WriteStatus(this.User, (Controller)this, string.Format("Success completed the payment (LiqPay) - {0}", (object)responseModel.amount));
                    return View("Success");
                }
            }
            // Reached both when the signatures differ and when the status is not "success".
            return (IActionResult)View("Error");
        }

        [Route("PersonalArea/Payment/PayPal/1")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult PayPalStep1()
        {
            return PartialView("PayPal/Step1");
        }

        [Route("PersonalArea/Payment/PayPal/2/{Amount:decimal}")]
        [Helpers.NotFound("EnablePayments")]
        public IActionResult PayPalStep2(decimal Amount)
        {
            ViewBag.Amount = Amount;
            return View("PayPal/Step2");
        }

        [Route("PersonalArea/Payment/PayPal/CreateOrder/{Amount:decimal}")]
        [Helpers.NotFound("EnablePayments")]
        public async Task<IActionResult> PayPalCreateOrder(decimal Amount)
        {
            PayPalResultModel payPalResultModel = await this.personalAreaPaymentsManager.PlaceOrderPayPal(this.User.ID, Amount);
            PayPalResultModel data = payPalResultModel;
            if (data.IsSuccess)
                LogHelper.WriteStatus(this.User, (Controller)this, string.Format("Created a payment (PayPal) - {0}", (object)Amount));
            // OrderId is null when the result has no Order, and ExceptionMessage falls back to an
            // empty string when there is no exception.
            return (IActionResult)this.Json((object)new
            {
                IsSuccess = data.IsSuccess,
                OrderId = data.Order?.Id,
                ExceptionTitle = Resource.Information,
                ExceptionMessage = data?.Exception?.Message ?? ""
            });
        }

        [Route("PersonalArea/Payment/PayPal/CaptureOrder/{OrderId}")]
        [HttpPost]
        public async Task<IActionResult> PayPalCaptureOrder(string OrderId)
        {
            PayPalResultModel payPalResultModel = await this.personalAreaPaymentsManager.CompleteOrderPayPal(this.User.ID, OrderId);
            PayPalResultModel data = payPalResultModel;
            if (data.IsSuccess)
                LogHelper.WriteStatus(this.User, (Controller)this, "Success completed the payment (PayPal) id: " + OrderId);
            // On failure, Message carries the exception message from the manager's result instead
            // of the success text.
            return (IActionResult)this.Json((object)new
            {
                IsSuccess = data.IsSuccess,
                Message = data.IsSuccess ? Resource.PaymentSuccessMessage : data.Exception.Message
            });
        }

        /// <summary>
        /// Picks the view only from the IsSuccess query value; no order state is checked here.
        /// </summary>
        [Route("PersonalArea/Payment/PayPal/Result")]
        public IActionResult Result(bool IsSuccess)
            => (IActionResult)this.View(IsSuccess ? "Success" : "Error");
    }
}
