/*
 * Holds the values of an edit form: device selection with a hidden companion field, a period with
 * optional From/To bounds and year and month numbers, source and destination text and ports,
 * chosen protocol ids, how this filter combines with a named base filter, a row limit and a field
 * list.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class EditIPv4ViewModel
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
        public int SourceAndDestination { get; set; }
        public string SourceText { get; set; }
        public string DestinationText { get; set; }
        public string SourcePort { get; set; }
        public string DestinationPort { get; set; }
        public List<int> Protocols { get; set; }
        public int ThisAndBaseFilter { get; set; }
        public string BaseFilterName { get; set; }
        /// <summary>
        /// RowLimit starts at 1000 unless the form supplies another value.
        /// </summary>
        public int RowLimit { get; set; } = 1000;
        public string Fields { get; set; }
    }
}
