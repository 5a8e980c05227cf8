/*
 * One row of a calls summary. Only the id and the cost are numeric; the amount, type, direction,
 * number, date and time are kept as display text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CallsSummaryItemModel
    {
        public long ID { get; set; }
        public string Amount { get; set; }
        public string CallType { get; set; }
        public string CallDirection { get; set; }
        public decimal Cost { get; set; }
        public string DN { get; set; }
        public string CallDate { get; set; }
        public string CallTime { get; set; }
    }
}
