/*
 * Reports whether a send succeeded and, if it faulted, the exception it raised.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Mailer.Models
{
    public class SendEmailResult
    {
        public bool IsSuccess { get; set; }
        public Exception Exception { get; set; }
    }
}
