/*
 * Records one fee amount for a customer service and the date from which it applies.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CustomerServiceHistoryItemModel
    {
        public int ID { get; set; }
        public int ServiceID { get; set; }
        public decimal FeeAmount { get; set; }
        public DateTime FromDate { get; set; }
    }
}
