using System;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// One generated file in the history. FileName holds the full path, not only the name.
    /// </summary>
    public class ReportHistoryItem
    {
        /// <summary>
        /// Nome completo del file con percorso
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Data del file
        /// </summary>
        public DateTime FileDate { get; set; }
    }
}
