using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Informazioni lette dal file rdl della segnalazione
    /// </summary>
    public class RdlReportInfo
    {
        public RdlReportInfo()
        {
            // Both collections start empty, so readers of an rdl with no variables or formats can
            // iterate without a null check.
            Variables = new List<ReportVariable>();
            ExportFormats = new Dictionary<string, string>();
        }

        /// <summary>
        /// Variablili dichiarate nel rdl
        /// </summary>
        public List<ReportVariable> Variables { get; set; }

        /// <summary>
        /// Formati di esportazione supportati dalla segnalazione
        /// </summary>
        public Dictionary<string, string> ExportFormats { get; set; }

        /// <summary>
        /// Lingua della segnalazione
        /// </summary>
        public string Language { get; set; }
    }
}
