// Small replacement of the LumiSoft.Net library (not served by NuGet): only the members that the
// FTP server data source (029 FtpServerSource) calls. Binding descriptions and the session event
// arguments of the TCP server.
using System;
using System.Net;

namespace LumiSoft.Net
{
    public enum BindInfoProtocol
    {
        TCP,
        UDP
    }

    /// <summary>Where a server listens: host name, protocol, local address and port.</summary>
    public class IPBindInfo
    {
        public IPBindInfo(string hostName, BindInfoProtocol protocol, IPAddress ip, int port)
        {
            HostName = hostName;
            Protocol = protocol;
            IP = ip;
            Port = port;
        }

        public string HostName { get; }
        public BindInfoProtocol Protocol { get; }
        public IPAddress IP { get; }
        public int Port { get; }
    }
}

namespace LumiSoft.Net.TCP
{
    /// <summary>Raised by a server when a client connection gets its session.</summary>
    public class TCP_ServerSessionEventArgs<T> : EventArgs
    {
        public TCP_ServerSessionEventArgs(T session)
        {
            Session = session;
        }

        public T Session { get; }
    }
}
