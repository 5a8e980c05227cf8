using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using QuataRo.Tariscope.WebAdministration.Reporting.Models.Resources;
using QuataRo.Shared.Extensions;
using System;
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// A report file as listed in the UI. Its metadata comes from an optional "&lt;report
    /// file&gt;.xml" manifest next to it.
    /// </summary>
    public class ReportModel
    {
        /// <summary>
        /// Info minimali per la segnalazione
        /// </summary>
        public LightReportModel Data { get; private set; }

        /// <summary>
        /// Descrizione della segnalazione
        /// </summary>
        public string Description { get; private set; }

        /// <summary>
        /// Immagine della segnalazione
        /// </summary>
        public string Screenshot { get; private set; }

        /// <summary>
        /// Data ultima modifica all'RDL
        /// </summary>
        public DateTime LastModificateDate { get; private set; }

        /// <summary>
        /// Data di creazione
        /// </summary>
        public string CreateDate { get; set; }

        /// <summary>
        /// Versione DB di riferimento
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// Autore/i della segnalazione
        /// </summary>
        public string Author { get; set; }

        private ReportModel()
        {
        }

        public ReportModel(string FilePath)
        {
            // The write time is read before the manifest is loaded, so a missing report file
            // throws here.
            LastModificateDate = new FileInfo(FilePath).LastWriteTimeUtc.ToLocalTime();
            LoadReportData(FilePath);
        }

        /// <summary>
        /// Carica i dati dal file XML
        /// </summary>
        /// <param name="FilePath">File XML</param>
        private void LoadReportData(string FilePath)
        {
            ReportManifest rm = null;
            // The manifest path is the full report path plus ".xml", for example "Sales.rdl.xml".
            if (System.IO.File.Exists(FilePath + ".xml"))
                rm = Serializer.FromXmlFile<ReportManifest>(new ReportManifest(), FilePath + ".xml");

            // Without a manifest or a name in it, the displayed name is the file name without its
            // extension.
            Data = new LightReportModel() { FileName = System.IO.Path.GetFileNameWithoutExtension(FilePath), FilePath = FilePath, Name = rm?.ReportInfo?.Name ?? System.IO.Path.GetFileNameWithoutExtension(FilePath) };
            Description = rm?.ReportInfo?.Description ?? string.Empty;
            // A blank screenshot falls back to the placeholder resource as well as a missing one.
            Screenshot = !string.IsNullOrWhiteSpace(rm?.ReportInfo?.Screenshot) ? rm?.ReportInfo?.Screenshot : Resource.EmptyScreen;
            CreateDate = rm?.ReportInfo?.CreateDate ?? string.Empty;
            // These defaults apply only when the value is null. An empty string in the manifest is
            // kept as is.
            Version = rm?.ReportInfo?.Version ?? "1.0";
            Author = rm?.ReportInfo?.Author ?? "QuataRo";
        }
    }
}
