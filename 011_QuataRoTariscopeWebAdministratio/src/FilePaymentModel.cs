/*
 * One payment row read from a file. AbonentID can be null, so a row can exist with no matched
 * abonent. RecDate stays as text, while Payment is a decimal.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class FilePaymentModel
    {
        public int? AbonentID { get; set; }

        public string TariscopeAbonentName { get; set; }

        public string RecDate { get; set; }

        public string AbonentFullName { get; set; }

        public string DN { get; set; }

        public decimal Payment { get; set; }

        public string Description { get; set; }

        public string BankAuthority { get; set; }
        public string PaymentType { get; set; }
    }
}
