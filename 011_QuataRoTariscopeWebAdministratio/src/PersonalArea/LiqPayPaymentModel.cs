/*
 * Fields for a LiqPay payment request, named in lowercase; version 3, action pay, a description
 * and a comma-separated list of payment types are preset, and the rest must be filled in.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class LiqPayPaymentModel
    {
        public string public_key { get; set; }
        public decimal amount { get; set; }
        public string currency { get; set; }
        public string order_id { get; set; }
        public int version { get; set; } = 3;
        public string language { get; set; }
        public string action { get; set; } = "pay";
        public string description { get; set; } = "Tariscope payment.";
        public string paytypes { get; set; } = "apay,gpay,card,liqpay,privat24,masterpass,qr";
        public string result_url { get; set; }
    }
}
