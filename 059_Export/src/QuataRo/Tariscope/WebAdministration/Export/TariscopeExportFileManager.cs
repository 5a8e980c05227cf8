using System;
using System.Threading.Tasks;
using QuataRo.Shared.Export;

namespace QuataRo.Tariscope.WebAdministration.Export
{
    /// <summary>
    /// Writes a table to a file in the given format with the export library's writers and raises
    /// ExportResult with the outcome before Save completes.
    /// </summary>
    public class TariscopeExportFileManager
    {
        public event EventHandler<ExportResultEventArgs> ExportResult;

        public Task Save(ExportTo format, ITariscopeExportTable table, string path)
        {
            return Task.Run(() =>
            {
                bool successful = false;
                try
                {
                    TariscopeExportBase writer = GetWriter(format, table);
                    writer.SaveFinished += (sender, e) => successful = e.Successful;
                    writer.Save(path);
                }
                catch (Exception)
                {
                    // A writer that throws (an unknown font, a cancelled save) leaves no file.
                    successful = false;
                }
                ExportResult?.Invoke(this, new ExportResultEventArgs(successful));
            });
        }

        private static TariscopeExportBase GetWriter(ExportTo format, ITariscopeExportTable table)
        {
            switch (format)
            {
                case ExportTo.Html:
                    return new HtmlWriter(table);
                case ExportTo.Csv:
                    return new QuataRo.Shared.Export.TextWriter(table);
                case ExportTo.Pdf:
                    return new PdfWriter(table);
                case ExportTo.Excel:
                case ExportTo.none:
                default:
                    return new ExcelWriter(table);
            }
        }
    }
}
