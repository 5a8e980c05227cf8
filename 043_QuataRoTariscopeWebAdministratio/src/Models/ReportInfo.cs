namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Attributi univoci della segnalazione
    /// </summary>
    public class ReportInfo
    {
        /// <summary>
        /// Nome leggibile della segnalazione
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Breve descrizione della segnalazione
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Data di creazione
        /// </summary>
        public string CreateDate { get; set; }

        /// <summary>
        /// Versione del database 100,110,115...
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// Elenco degli autori
        /// </summary>
        public string Author { get; set; }

        /// <summary>
        /// Immagine della segnalazione
        /// </summary>
        public string Screenshot { get; set; }
    }
}
