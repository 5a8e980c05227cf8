using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Manifesto della segnalazione contente le informazioni della segnalazione
    /// </summary>
    [XmlRoot(ElementName = "Report")]
    public class ReportManifest
    {
        /// <summary>
        /// Maps to the ReportInfo child of the root "Report" element in the .xml manifest.
        /// </summary>
        public ReportInfo ReportInfo { get; set; }
    }
}
