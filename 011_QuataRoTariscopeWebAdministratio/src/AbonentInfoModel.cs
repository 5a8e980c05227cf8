/*
 * Holds one abonent's summary for display: the account id, the active-from and active-to dates as
 * ready text, extensions, name and tariff plan, and the month's charges, payments and debts as
 * decimals.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AbonentInfoModel
    {
        public int AccountId { get; set; }
        public string ActiveFrom { get; set; }
        public string ActiveTo { get; set; }
        public string Extensions { get; set; }
        public string Name { get; set; }
        public string TarifPlan { get; set; }
        public decimal MonthCharges { get; set; }
        public decimal MonthPayments { get; set; }
        public decimal StartMonthDebt { get; set; }
        public decimal TotalDebt { get; set; }
    }
}
