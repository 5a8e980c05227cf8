/*
 * Tracks a call-transfer run in a mutable struct of public fields: state flags, error details,
 * progress counters and the start time. Because it is a value type, each copy has its own state,
 * so calling Reset or writing a field on a copy leaves the original unchanged.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public struct CallsTransferStatusModel
    {
        /// <summary>
        /// The ErrorType values: 0 when no parser serves the device, 1 when a file fails.
        /// </summary>
        public enum ErrorTypes { Internal, Scripting }
        public long LastID;
        public bool Wait;
        public bool InAction;
        public bool Completed;
        public bool HasError;
        public int ErrorType;
        public string Message;
        public int Progress;
        public int TotalFiles;
        public int FilesProcessed;
        public long TotalSizeKB;
        public DateTime StartTime;
        public void Reset()
        {
            LastID = 0;
            Wait = true;
            InAction = false;
            Completed = false;
            HasError = false;
            // A value of -1 means no error type has been set; it matches neither ErrorTypes value.
            ErrorType = -1;
            Message = string.Empty;
            Progress = 0;
            TotalFiles = 0;
            FilesProcessed = 0;
            TotalSizeKB = 0;
            StartTime = DateTime.Now;
        }
        /// <summary>
        /// The hh format shows only the hours part without whole days, so 26 hours elapsed reads as
        /// 02:00:00.
        /// </summary>
        public string GetElapsed() { return (DateTime.Now - StartTime).ToString("hh\\:mm\\:ss"); }
    }
}
