/*
 * Groups an account's decimal totals: debt at the start and end, the month's charges and payments,
 * and predicted charges.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AccountSummaryModel
    {
        public decimal StartDebt { get; set; }
        public decimal EndDebt { get; set; }
        public decimal MonthCharges { get; set; }
        public decimal MonthPayments { get; set; }
        public decimal PredictedCharges { get; set; }
    }
}
