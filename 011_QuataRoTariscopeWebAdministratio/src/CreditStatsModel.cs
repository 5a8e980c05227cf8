/*
 * Holds the total, available and distributed credit figures, already formatted as text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class CreditStatsModel
    {
        public string Total { get; set; }
        public string Available { get; set; }
        public string Distributed { get; set; }
    }
}
