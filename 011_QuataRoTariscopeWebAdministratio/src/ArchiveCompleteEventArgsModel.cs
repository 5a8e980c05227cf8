/*
 * Event data telling whether an archive run succeeded, with a message. Both values are set once in
 * the constructor and read back through getters.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ArchiveCompleteEventArgsModel : EventArgs
    {
        private readonly bool IsSuccess;
        private readonly string Message;
        public ArchiveCompleteEventArgsModel(bool IsSuccess, string Message)
        {
            this.IsSuccess = IsSuccess;
            this.Message = Message;
        }
        public bool GetIsSuccess() { return IsSuccess; }
        public string GetMessage() { return Message; }
    }
}
