/*
 * Holds the values of an edit form: device selection and a hidden companion, a period with
 * optional From/To bounds and year and month numbers, an abonent with its hidden companion, chosen
 * service ids, base filter combination and a field list.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class EditServicesViewModel
    {
        public string Name { get; set; }
        public string DevicesHidden { get; set; }
        public string Devices { get; set; }
        public CallsViewPeriod Period { get; set; }
        public DateTime? From { get; set; }
        public DateTime? To { get; set; }
        public int? YearNumber { get; set; }
        public int? YMonthNumber { get; set; }
        public bool PeriodFromEnable { get; set; }
        public bool PeriodToEnable { get; set; }
        public string Abonent { get; set; }
        public string AbonentHidden { get; set; }
        public List<int> Services { get; set; }
        public int ThisAndBaseFilter { get; set; }
        public string BaseFilterName { get; set; }
        /// <summary>
        /// RowLimit starts at 1000 unless the form supplies another value.
        /// </summary>
        public int RowLimit { get; set; } = 1000;
        public string Fields { get; set; }
    }
}
