/*
 * Host contract passed to a compiled script in IScript.Init. It provides settings such as timeout,
 * text encoding, connection string and profile name, plus a named property store. It covers
 * sending strings or bytes and waiting for expected replies, port control, mail, event logging and
 * access to received data blocks. Close lets the script answer a shutdown by setting Cancel.
 */
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Events;
using System;
using System.Collections.Generic;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Interfaces
{
    public interface IScriptHost
    {
        event CloseEventHandler Close;

        int DefaultTimeout { get; set; }
        Encoding TextEncoding { get; set; }
        string DatabaseConnectionString { get; }
        string ProfileName { get; }

        object GetProperty(string Name);

        object SetProperty(string Name, object Value);

        void SendData(byte[] sData);
        void Send(string sData);

        void Wait(Int32 Timeout);

        bool WaitFor(string sData = "", Int32 Timeout = -1);

        bool WaitFor(byte[] sData, Int32 Timeout = -1);

        long WaitForMultiple(List<string> ItemsToWait, Int32 Timeout = -1);

        long WaitForMultiple(List<byte[]> ItemsToWait, Int32 Timeout = -1);

        void OpenPort();

        void ClosePort();

        bool IsPortOpened();

        void SendMail(string SendTo, string Subject, string MessageText, string AttachmentFile = null);

        void AddEvent(string EventText, Int32 EventLevel = 0);

        byte[] GetReceivedBufferBlock();
    }
}
