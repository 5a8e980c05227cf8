namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Versione light della segnalazione
    /// </summary>
    public class LightReportModel
    {
        /// <summary>
        /// Nome visualizzato della segnalazione
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Nome del file
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Percorso fisico del file
        /// </summary>
        public string FilePath { get; set; }
    }
}
