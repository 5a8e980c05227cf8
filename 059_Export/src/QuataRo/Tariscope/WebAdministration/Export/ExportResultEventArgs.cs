using System;

namespace QuataRo.Tariscope.WebAdministration.Export
{
    /// <summary>
    /// Result of one export: whether the file was written.
    /// </summary>
    public class ExportResultEventArgs : EventArgs
    {
        public bool Successful { get; private set; }

        public ExportResultEventArgs(bool successful)
        {
            Successful = successful;
        }
    }
}
