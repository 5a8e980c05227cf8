/*
 * Groups start and end debt, charge and payment amounts with a text date.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SubscriberAccountSummary
    {
        public decimal start_debt { get; set; }
        public decimal end_debt { get; set; }
        public decimal charge { get; set; }
        public decimal payment { get; set; }
        public string date { get; set; }
    }
}
