namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    /// <summary>
    /// The payment result that LiqPay posts back (base64 JSON in "data"), with the fields the
    /// personal area reads.
    /// </summary>
    public class LiqPayResponseModel
    {
        public string status { get; set; }
        public string order_id { get; set; }
        public int payment_id { get; set; }
        public decimal amount { get; set; }
        public string currency { get; set; }
    }
}
