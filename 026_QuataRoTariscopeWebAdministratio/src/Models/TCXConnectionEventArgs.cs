/*
 * Event data raised by TCXConnection when a request or a parse fails. StatusCode is the HTTP
 * status when one was received, and 0 when an exception or a deserialization failure occurred.
 */
using System;
using System.Net;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class TCXConnectionEventArgs : EventArgs
   {
      public TCXConnectionEventArgs(string APIPart, HttpStatusCode StatusCode, string Message)
      {
         this.APIPart = APIPart;
         this.StatusCode = StatusCode;
         this.Message = Message;
      }

      public string APIPart { get; private set; }
      public HttpStatusCode StatusCode { get; private set; }
      public string Message { get; private set; }
   }
}
