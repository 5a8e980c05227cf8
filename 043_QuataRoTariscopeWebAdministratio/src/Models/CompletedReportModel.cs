using System;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Segnalazione eseguita
    /// </summary>
    public class CompletedReportModel
    {
        /// <summary>
        /// Nome della segnalazione
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Esecuzione completata con successo
        /// </summary>
        public bool IsSuccess { get; set; }

        /// <summary>
        /// Nome del file generato
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Indica se il file generato è un html
        /// </summary>
        public bool IsHtml
        {
            get
            {
                // Only successful runs count as HTML, and the check is case-insensitive.
                // OutputFileName must be set whenever IsSuccess is true.
                return IsSuccess && OutputFileName.ToLower().EndsWith("html");
            }
        }

        /// <summary>
        /// Indica se il file generato è un pdf
        /// </summary>
        public bool IsPdf
        {
            get
            {
                // Matches any name ending in "pdf", so a report rendered as MHTMLTOPDF with a .pdf
                // name also counts.
                return IsSuccess && OutputFileName.ToLower().EndsWith("pdf");
            }
        }
    }
}
