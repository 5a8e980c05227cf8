using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Events;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Interfaces;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting
{
    /// <summary>
    /// The host an observer script runs against: the observer's data source (send, wait for and
    /// read the received data), its database connection, mail through the main server, the log
    /// and a table of runtime properties.
    /// </summary>
    public class LanguageExtender : IScriptHost
    {
        private readonly ObserverService _observer;
        private readonly Dictionary<string, object> _properties = new Dictionary<string, object>();
        private readonly object _lockBuffer = new object();
        private readonly List<byte> _received = new List<byte>();

        public LanguageExtender(ObserverService observer)
        {
            _observer = observer;
        }

        public event CloseEventHandler Close;

        public int DefaultTimeout { get; set; } = 30000;

        public Encoding TextEncoding { get; set; } = Encoding.ASCII;

        public string DatabaseConnectionString => _observer.ConnectionString;

        public string ProfileName => _observer.ProfileName;

        /// <summary>
        /// Raises Close; a handler sets cancel to ask the host to stay.
        /// </summary>
        public void OnClose(ref bool cancel)
        {
            Close?.Invoke(ref cancel);
        }

        /// <summary>
        /// Adds a block the data source has received and wakes the waiting script.
        /// </summary>
        public void AddReceivedDataBlock(byte[] data)
        {
            lock (_lockBuffer)
            {
                _received.AddRange(data);
                Monitor.PulseAll(_lockBuffer);
            }
        }

        /// <summary>
        /// Returns the data received so far and empties the buffer.
        /// </summary>
        public byte[] GetReceivedBufferBlock()
        {
            lock (_lockBuffer)
            {
                var data = _received.ToArray();
                _received.Clear();
                return data;
            }
        }

        public object GetProperty(string Name)
        {
            lock (_properties)
            {
                return _properties.TryGetValue(Name, out var value) ? value : null;
            }
        }

        public object SetProperty(string Name, object Value)
        {
            lock (_properties)
            {
                _properties[Name] = Value;
            }

            return Value;
        }

        public void SendData(byte[] sData)
        {
            _observer.Datasource.Send(sData);
        }

        public void Send(string sData)
        {
            _observer.Datasource.Send(sData, TextEncoding);
        }

        public void Wait(int Timeout)
        {
            Thread.Sleep(Timeout);
        }

        public bool WaitFor(string sData = "", int Timeout = -1)
        {
            return WaitFor(TextEncoding.GetBytes(sData ?? string.Empty), Timeout);
        }

        public bool WaitFor(byte[] sData, int Timeout = -1)
        {
            return WaitForMultiple(new List<byte[]> { sData }, Timeout) >= 0;
        }

        public long WaitForMultiple(List<string> ItemsToWait, int Timeout = -1)
        {
            return WaitForMultiple(ItemsToWait.Select(x => TextEncoding.GetBytes(x ?? string.Empty)).ToList(), Timeout);
        }

        /// <summary>
        /// Waits until the received data holds one of the items and returns its index, or -1 when
        /// the time runs out. The data up to the end of the match is taken from the buffer; an empty
        /// item matches any received data.
        /// </summary>
        public long WaitForMultiple(List<byte[]> ItemsToWait, int Timeout = -1)
        {
            int timeout = Timeout < 0 ? DefaultTimeout : Timeout;
            var clock = Stopwatch.StartNew();

            lock (_lockBuffer)
            {
                while (true)
                {
                    for (int i = 0; i < ItemsToWait.Count; i++)
                    {
                        int end = MatchEnd(ItemsToWait[i]);
                        if (end >= 0)
                        {
                            _received.RemoveRange(0, end);
                            return i;
                        }
                    }

                    int left = timeout - (int)clock.ElapsedMilliseconds;
                    if (left <= 0)
                    {
                        return -1;
                    }

                    Monitor.Wait(_lockBuffer, left);
                }
            }
        }

        private int MatchEnd(byte[] item)
        {
            if (item.Length == 0)
            {
                return _received.Count > 0 ? _received.Count : -1;
            }

            for (int start = 0; start + item.Length <= _received.Count; start++)
            {
                int n = 0;
                while (n < item.Length && _received[start + n] == item[n])
                {
                    n++;
                }

                if (n == item.Length)
                {
                    return start + n;
                }
            }

            return -1;
        }

        public void OpenPort()
        {
            _observer.Datasource.Open();
        }

        public void ClosePort()
        {
            _observer.Datasource.Close();
        }

        public bool IsPortOpened()
        {
            return _observer.Datasource != null && _observer.Datasource.IsOpened();
        }

        /// <summary>
        /// Sends the mail through the main server; an attachment file goes with its extension.
        /// </summary>
        public void SendMail(string SendTo, string Subject, string MessageText, string AttachmentFile = null)
        {
            try
            {
                SendEmailResponse response;
                if (string.IsNullOrEmpty(AttachmentFile))
                {
                    response = _observer.HubClient.SendEmail(new SendEmailReuest { Address = SendTo, Subject = Subject, Body = MessageText });
                }
                else
                {
                    var request = new SendEmailWithAttachmentsReuest { Address = SendTo, Subject = Subject, Body = MessageText };
                    request.Attachments.Add(new MailAttachments
                    {
                        Extension = Path.GetExtension(AttachmentFile),
                        Content = Google.Protobuf.ByteString.CopyFrom(File.ReadAllBytes(AttachmentFile))
                    });
                    response = _observer.HubClient.SendEmailWithAttachments(request);
                }

                if (response.ResultCase == SendEmailResponse.ResultOneofCase.Error)
                {
                    Logger.Error("Script mail not sent: {0}", response.Error);
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Script mail not sent: {0}", ex.Message);
            }
        }

        /// <summary>
        /// EventLevel is a LogLevels value.
        /// </summary>
        public void AddEvent(string EventText, int EventLevel = 0)
        {
            Logger.Instance.WriteLog(EventText, (LogLevels)EventLevel);
        }
    }
}
