using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Contiene i dati della segnalazione per l'esecuzione
    /// </summary>
    public class ReportRunData
    {
        /// <summary>
        /// Impostazioni di stampa
        /// </summary>
        public ReportPageSettings PageSettings { get; set; }

        /// <summary>
        /// Percorso completo del report
        /// </summary>
        public string ReportFilePath { get; set; }

        /// <summary>
        /// Variabili della segnalazione in formato JSON
        /// </summary>
        public string JsonVars { get; set; }

        /// <summary>
        /// Formato del file di output
        /// </summary>
        public string OutputFileFormat { get; set; }

        /// <summary>
        /// Cartella di destinazione del file di output
        /// </summary>
        public string OutputFolder { get; set; }

        /// <summary>
        /// Nome del file
        /// </summary>
        public string OutputFile { get; set; }

        /// <summary>
        /// Mail dell'utente che ha richiesto il report
        /// </summary>
        public string OwnerEmail { get; set; }

        #region Getter

        [JsonIgnore]
        public IEnumerable<KeyValuePair<string, string>> GetVariables
        {
            get
            {
                try
                {
                    // Expects a flat JSON object of string values. A null or malformed JsonVars,
                    // or a nested value, yields an empty list instead of throwing.
                    Dictionary<string, string> vars = JsonConvert.DeserializeObject<Dictionary<string, string>>(JsonVars);
                    return vars.ToList();
                }
                catch
                {
                    return new List<KeyValuePair<string, string>>();
                }
            }
        }

        [JsonIgnore]
        public string GetDeviceInfo
        {
            get
            {
                // Builds the device info XML that holds the page size and margins in inches.
                // PageSettings must not be null.
                StringBuilder sb = new StringBuilder();
                sb.Append("<DeviceInfo>");
                // ToString uses the current culture, so a comma decimal is replaced to keep a
                // point, as in "8.268in".
                sb.Append("<PageWidth>" + ReportPageSettings.MmToInch(PageSettings.Width).ToString().Replace(",", ".") + "in</PageWidth>");
                sb.Append("<PageHeight>" + ReportPageSettings.MmToInch(PageSettings.Height).ToString().Replace(",", ".") + "in</PageHeight>");
                sb.Append("<MarginTop>" + ReportPageSettings.MmToInch(PageSettings.MarginTop).ToString().Replace(",", ".") + "in</MarginTop>");
                sb.Append("<MarginLeft>" + ReportPageSettings.MmToInch(PageSettings.MarginLeft).ToString().Replace(",", ".") + "in</MarginLeft>");
                sb.Append("<MarginRight>" + ReportPageSettings.MmToInch(PageSettings.MarginRight).ToString().Replace(",", ".") + "in</MarginRight>");
                sb.Append("<MarginBottom>" + ReportPageSettings.MmToInch(PageSettings.MarginBottom).ToString().Replace(",", ".") + "in</MarginBottom>");
                sb.Append("</DeviceInfo>");
                return sb.ToString();
            }
        }

        /// <summary>
        /// Restituisce il percorso completo del file
        /// </summary>
        [JsonIgnore]
        public string GetSavePath { get { return Path.Combine(OutputFolder, OutputFile); } }

        /// <summary>
        /// Restituisce il formato di esportazione <para/>
        /// Questo è necessario perchè il parametro KeyValuePair.format="pdf" 
        /// non viene letto bene da SSRS e lo interpreta come MHTML <para/>
        /// Invece format="MHTMLTOPDF" viene cmq interpretato come MHTML
        /// </summary>
        [JsonIgnore]
        public string GetOutputFileFormat
        {
            get
            {
                // MHTMLTOPDF is sent to the renderer as MHTML, while the saved file still gets a
                // .pdf extension.
                return this.OutputFileFormat == "MHTMLTOPDF" ? "MHTML" : this.OutputFileFormat;
            }
        }

        #endregion

        #region Costruttori

        public ReportRunData()
        {
        }

        /// <summary>
        /// Leaves the owner email as an empty string, not null.
        /// </summary>
        public ReportRunData(ReportPageSettings PageSettings, string ReportFilePath, string JsonVars, string OutputFileFormat, string OutputFolder) : this(PageSettings, ReportFilePath, JsonVars, OutputFileFormat, OutputFolder, string.Empty)
        {
        }

        public ReportRunData(ReportPageSettings PageSettings, string ReportFilePath, string JsonVars, string OutputFileFormat, string OutputFolder, string OwnerEmail)
        {
            this.PageSettings = PageSettings;
            this.ReportFilePath = ReportFilePath;
            this.JsonVars = JsonVars;
            this.OutputFileFormat = OutputFileFormat;
            this.OutputFolder = OutputFolder;
            this.OwnerEmail = OwnerEmail;
        }

        #endregion

        /// <summary>
        /// Restituisce l'estensione del report in base al formato impostato
        /// </summary>
        public string GetReportExtension()
        {
            // The match is case-sensitive. "Excel" is mixed case while the other keys are upper
            // case, and any other value gives the "unknown" extension.
            switch (OutputFileFormat)
            {
                case "Excel":
                    return "xls";
                case "EXCELOPENXML":
                    return "xlsx";
                case "IMAGE":
                    return "tiff";
                case "PDF":
                    return "pdf";
                case "MHTMLTOPDF":
                    return "pdf";
                case "WORD":
                    return "doc";
                case "WORDOPENXML":
                    return "docx";
                case "MHTML":
                    return "mht";
                case "HTML5":
                    return "html";
                case "HTML4.0":
                    return "html";
                default:
                    return "unknown";
            }
        }

        #region Metodi

        public void SetOutputFileName(string Name)
        {
            // The extension follows OutputFileFormat at the time of the call, so the format should
            // be set first. For example, "Sales" with EXCELOPENXML becomes "Sales.xlsx".
            OutputFile = Name + "." + GetReportExtension();
        }

        #endregion

    }
}
