/*
 * Result of an import run, carried by the Completed event. It holds a message, whether the run
 * succeeded, and how many countries were counted. The failure paths shown always pass 0 imported.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    using System;

    public class ImportFromFileCompleteEventArgs : EventArgs
    {
        public bool IsSuccess { get; private set; }

        public int TotalImported { get; private set; }

        public string Message { get; private set; }

        public ImportFromFileCompleteEventArgs(string Message, bool IsSuccess, int TotalImported)
        {
            this.Message = Message;
            this.IsSuccess = IsSuccess;
            this.TotalImported = TotalImported;
        }
    }
}
