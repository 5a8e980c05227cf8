/*
 * Holds one subscriber's details as settable properties with no behaviour. Dates such as
 * contractdate, birthday and the codes are kept as strings, so their format is whatever the code
 * that fills them chose. No constructor sets defaults, so unset strings are null and numbers are
 * zero. Values such as gender, deliverytype and abonenttype are plain ints with no mapping to
 * names here.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Subscriber
    {
        public int id { get; set; }
        public string fullname { get; set; }
        public string city { get; set; }
        public string street { get; set; }
        public string house { get; set; }
        public string flat { get; set; }
        public string email { get; set; }
        public string description { get; set; }
        public string authcode { get; set; }
        public bool ispublic { get; set; }
        public int abonenttype { get; set; }
        public string code { get; set; }
        public string zipcode { get; set; }
        public string personalcode { get; set; }
        public string contractid { get; set; }
        public string information { get; set; }
        public string privilegesinfo { get; set; }
        public string area { get; set; }
        public string contractdate { get; set; }
        public string building { get; set; }
        public string floornumber { get; set; }
        public string accountId { get; set; }
        public int gender { get; set; }
        public string birthday { get; set; }
        public string bankaccount { get; set; }
        public string bankmfo { get; set; }
        public string taxcode { get; set; }
        public int deliverytype { get; set; }
        public decimal privilegesdiscount { get; set; }
    }
}
