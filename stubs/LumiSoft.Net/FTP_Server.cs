// Small replacement of the LumiSoft.Net library (not served by NuGet): a working FTP server
// (RFC 959 control connection, passive and active data connections) that leaves every file
// operation to the host through the events of FTP_Session, as 029's FtpServerSource uses it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using LumiSoft.Net.FTP;
using LumiSoft.Net.TCP;

namespace LumiSoft.Net.FTP.Server
{
    /// <summary>Listens on the Bindings and runs one FTP_Session for each client.</summary>
    public class FTP_Server : IDisposable
    {
        /// <summary>
        /// Unlike LumiSoft's FTP_Server, whose TCP_Server base offers MaxConnections and
        /// SessionIdleTimeout, this stub sets no limit on how many sessions run at once and never
        /// drops an idle one: a session lasts until its client disconnects or sends QUIT, or until
        /// Stop closes it.
        /// </summary>
        private readonly List<TcpListener> _listeners = new List<TcpListener>();
        private readonly List<FTP_Session> _sessions = new List<FTP_Session>();
        private bool _disposed;

        public IPBindInfo[] Bindings { get; set; } = new IPBindInfo[0];
        public bool IsRunning { get; private set; }

        public event EventHandler Started;
        public event EventHandler Stopped;
        public event EventHandler Disposed;
        public event EventHandler<TCP_ServerSessionEventArgs<FTP_Session>> SessionCreated;

        public void Start()
        {
            if (IsRunning) return;
            foreach (var binding in Bindings.Where(b => b != null && b.Protocol == BindInfoProtocol.TCP))
            {
                var listener = new TcpListener(binding.IP, binding.Port);
                listener.Start();
                _listeners.Add(listener);
                _ = AcceptLoop(listener);
            }
            IsRunning = true;
            Started?.Invoke(this, EventArgs.Empty);
        }

        public void Stop()
        {
            if (!IsRunning) return;
            IsRunning = false;
            foreach (var listener in _listeners) listener.Stop();
            _listeners.Clear();
            lock (_sessions)
            {
                foreach (var session in _sessions.ToList()) session.Close();
                _sessions.Clear();
            }
            Stopped?.Invoke(this, EventArgs.Empty);
        }

        public void Dispose()
        {
            if (_disposed) return;
            Stop();
            _disposed = true;
            Disposed?.Invoke(this, EventArgs.Empty);
        }

        private async Task AcceptLoop(TcpListener listener)
        {
            while (true)
            {
                TcpClient client;
                try
                {
                    client = await listener.AcceptTcpClientAsync().ConfigureAwait(false);
                }
                catch
                {
                    return; // listener stopped
                }
                var session = new FTP_Session(client);
                lock (_sessions) _sessions.Add(session);
                SessionCreated?.Invoke(this, new TCP_ServerSessionEventArgs<FTP_Session>(session));
                _ = Task.Run(async () =>
                {
                    await session.Run().ConfigureAwait(false);
                    lock (_sessions) _sessions.Remove(session);
                });
            }
        }
    }

    /// <summary>One client connection: reads commands and raises an event for each file operation.</summary>
    public class FTP_Session
    {
        private readonly TcpClient _client;
        private readonly NetworkStream _stream;
        private readonly StreamReader _reader;
        private string _user;
        private bool _authenticated;
        private string _renameFrom;
        private TcpListener _passive;
        private IPEndPoint _active;

        internal FTP_Session(TcpClient client)
        {
            _client = client;
            _stream = client.GetStream();
            _reader = new StreamReader(_stream, new UTF8Encoding(false));
            RemoteEndPoint = (IPEndPoint)client.Client.RemoteEndPoint;
            LocalEndPoint = (IPEndPoint)client.Client.LocalEndPoint;
        }

        public IPEndPoint RemoteEndPoint { get; }
        public IPEndPoint LocalEndPoint { get; }
        public string CurrentDir { get; set; } = "/";
        public bool IsAuthenticated => _authenticated;

        public event EventHandler<FTP_e_Authenticate> Authenticate;
        public event EventHandler<FTP_e_GetDirListing> GetDirListing;
        public event EventHandler<FTP_e_GetFile> GetFile;
        public event EventHandler<FTP_e_Cdup> Cdup;
        public event EventHandler<FTP_e_Stor> Stor;
        public event EventHandler<FTP_e_Cwd> Cwd;
        public event EventHandler<FTP_e_GetFileSize> GetFileSize;
        /// <summary>Raised once when the client connection ends (the name is the library's).</summary>
        public event EventHandler Disonnected;
        public event EventHandler<FTP_e_Dele> Dele;
        public event EventHandler<FTP_e_Rmd> Rmd;
        public event EventHandler<FTP_e_Mkd> Mkd;
        public event EventHandler<FTP_e_Appe> Appe;
        public event EventHandler<FTP_e_Rnto> Rnto;

        internal void Close()
        {
            try { _client.Close(); } catch { }
            try { _passive?.Stop(); } catch { }
        }

        internal async Task Run()
        {
            try
            {
                await Reply("220 FTP server ready.");
                string line;
                while ((line = await _reader.ReadLineAsync().ConfigureAwait(false)) != null)
                {
                    if (line.Length == 0) continue;
                    int space = line.IndexOf(' ');
                    string cmd = (space < 0 ? line : line.Substring(0, space)).ToUpperInvariant();
                    string arg = space < 0 ? string.Empty : line.Substring(space + 1);
                    if (cmd == "QUIT")
                    {
                        await Reply("221 Goodbye.");
                        break;
                    }
                    try
                    {
                        await Execute(cmd, arg).ConfigureAwait(false);
                    }
                    catch (Exception ex)
                    {
                        await Reply("550 " + ex.Message.Replace("\r", " ").Replace("\n", " "));
                    }
                }
            }
            catch
            {
                // connection dropped
            }
            finally
            {
                Close();
                Disonnected?.Invoke(this, EventArgs.Empty);
            }
        }

        private Task Reply(string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text + "\r\n");
            return _stream.WriteAsync(bytes, 0, bytes.Length);
        }

        private Task Reply(FTP_t_ReplyLine[] lines, string fallback)
        {
            if (lines == null || lines.Length == 0) return Reply(fallback);
            var text = string.Concat(lines.Select(l => l.ToString()));
            var bytes = Encoding.UTF8.GetBytes(text);
            return _stream.WriteAsync(bytes, 0, bytes.Length);
        }

        private async Task Execute(string cmd, string arg)
        {
            switch (cmd)
            {
                case "USER":
                    _user = arg;
                    _authenticated = false;
                    await Reply("331 Password required.");
                    return;
                case "PASS":
                    var auth = new FTP_e_Authenticate(_user, arg);
                    Authenticate?.Invoke(this, auth);
                    _authenticated = auth.IsAuthenticated;
                    await Reply(_authenticated ? "230 User logged in." : "530 Login incorrect.");
                    return;
                case "SYST":
                    await Reply("215 UNIX Type: L8");
                    return;
                case "FEAT":
                    await Reply("211-Features:\r\n SIZE\r\n PASV\r\n EPSV\r\n UTF8\r\n211 End");
                    return;
                case "NOOP":
                case "OPTS":
                case "MODE":
                case "STRU":
                case "ALLO":
                    await Reply("200 OK.");
                    return;
            }

            if (!_authenticated)
            {
                await Reply("530 Please login with USER and PASS.");
                return;
            }

            switch (cmd)
            {
                case "TYPE":
                    await Reply("200 Type set to " + arg + ".");
                    break;
                case "PWD":
                case "XPWD":
                    await Reply("257 \"" + CurrentDir + "\" is current directory.");
                    break;
                case "CWD":
                case "XCWD":
                    var cwd = new FTP_e_Cwd(arg);
                    Cwd?.Invoke(this, cwd);
                    await Reply(cwd.Response, "250 CWD command successful.");
                    break;
                case "CDUP":
                case "XCUP":
                    var cdup = new FTP_e_Cdup();
                    Cdup?.Invoke(this, cdup);
                    await Reply(cdup.Response, "250 CDUP command successful.");
                    break;
                case "PASV":
                    OpenPassive();
                    var ip = LocalEndPoint.Address.MapToIPv4().GetAddressBytes();
                    int port = ((IPEndPoint)_passive.LocalEndpoint).Port;
                    await Reply($"227 Entering Passive Mode ({ip[0]},{ip[1]},{ip[2]},{ip[3]},{port >> 8},{port & 255}).");
                    break;
                case "EPSV":
                    OpenPassive();
                    await Reply($"229 Entering Extended Passive Mode (|||{((IPEndPoint)_passive.LocalEndpoint).Port}|).");
                    break;
                case "PORT":
                    var p = arg.Split(',').Select(x => int.Parse(x.Trim(), CultureInfo.InvariantCulture)).ToArray();
                    ClosePassive();
                    _active = new IPEndPoint(new IPAddress(new[] { (byte)p[0], (byte)p[1], (byte)p[2], (byte)p[3] }), p[4] * 256 + p[5]);
                    await Reply("200 PORT command successful.");
                    break;
                case "EPRT":
                    var parts = arg.Split(arg[0]);
                    ClosePassive();
                    _active = new IPEndPoint(IPAddress.Parse(parts[2]), int.Parse(parts[3], CultureInfo.InvariantCulture));
                    await Reply("200 EPRT command successful.");
                    break;
                case "LIST":
                case "NLST":
                    await List(cmd, arg);
                    break;
                case "RETR":
                    var get = new FTP_e_GetFile(arg);
                    GetFile?.Invoke(this, get);
                    if (get.FileStream == null)
                    {
                        await Reply(get.Response, "550 File not available.");
                        break;
                    }
                    using (get.FileStream)
                    {
                        await Transfer(data => get.FileStream.CopyToAsync(data));
                    }
                    break;
                case "STOR":
                case "APPE":
                    FTP_e_File put = cmd == "STOR" ? new FTP_e_Stor(arg) : new FTP_e_Appe(arg);
                    if (put is FTP_e_Stor stor) Stor?.Invoke(this, stor);
                    else Appe?.Invoke(this, (FTP_e_Appe)put);
                    if (put.FileStream == null)
                    {
                        await Reply(put.Response, "550 Cannot store the file.");
                        break;
                    }
                    using (put.FileStream)
                    {
                        // Synchronous writes, so that streams which watch Write see every block.
                        await Transfer(data => Task.Run(() => data.CopyTo(put.FileStream)));
                    }
                    break;
                case "SIZE":
                    var size = new FTP_e_GetFileSize(arg);
                    GetFileSize?.Invoke(this, size);
                    await Reply(size.Response, size.FileSize < 0 ? "550 File not available." : "213 " + size.FileSize);
                    break;
                case "DELE":
                    var dele = new FTP_e_Dele(arg);
                    Dele?.Invoke(this, dele);
                    await Reply(dele.Response, "250 File deleted.");
                    break;
                case "RMD":
                case "XRMD":
                    var rmd = new FTP_e_Rmd(arg);
                    Rmd?.Invoke(this, rmd);
                    await Reply(rmd.Response, "250 Directory deleted.");
                    break;
                case "MKD":
                case "XMKD":
                    var mkd = new FTP_e_Mkd(arg);
                    Mkd?.Invoke(this, mkd);
                    await Reply(mkd.Response, "257 Directory created.");
                    break;
                case "RNFR":
                    _renameFrom = arg;
                    await Reply("350 Ready for RNTO.");
                    break;
                case "RNTO":
                    if (_renameFrom == null)
                    {
                        await Reply("503 RNFR required first.");
                        break;
                    }
                    var rnto = new FTP_e_Rnto(_renameFrom, arg);
                    _renameFrom = null;
                    Rnto?.Invoke(this, rnto);
                    await Reply(rnto.Response, "250 Rename successful.");
                    break;
                default:
                    await Reply("502 Command not implemented.");
                    break;
            }
        }

        private async Task List(string cmd, string arg)
        {
            // Options such as "-a" or "-l" are not paths.
            var path = string.Join(" ", arg.Split(' ').Where(x => !x.StartsWith("-", StringComparison.Ordinal)));
            var listing = new FTP_e_GetDirListing(path);
            GetDirListing?.Invoke(this, listing);
            if (listing.Response != null)
            {
                await Reply(listing.Response, null);
                return;
            }
            var sb = new StringBuilder();
            foreach (var item in listing.Items)
            {
                if (cmd == "NLST")
                {
                    sb.Append(item.Name).Append("\r\n");
                    continue;
                }
                var date = item.Modified.Year == DateTime.Now.Year
                    ? item.Modified.ToString("MMM dd HH:mm", CultureInfo.InvariantCulture)
                    : item.Modified.ToString("MMM dd  yyyy", CultureInfo.InvariantCulture);
                sb.Append(item.IsDir ? "drwxr-xr-x" : "-rw-r--r--")
                  .Append(" 1 owner group ")
                  .Append(item.Size.ToString(CultureInfo.InvariantCulture).PadLeft(12))
                  .Append(' ').Append(date).Append(' ').Append(item.Name).Append("\r\n");
            }
            var bytes = Encoding.UTF8.GetBytes(sb.ToString());
            await Transfer(data => data.WriteAsync(bytes, 0, bytes.Length));
        }

        private void OpenPassive()
        {
            ClosePassive();
            _active = null;
            _passive = new TcpListener(LocalEndPoint.Address, 0);
            _passive.Start();
        }

        private void ClosePassive()
        {
            try { _passive?.Stop(); } catch { }
            _passive = null;
        }

        /// <summary>Opens the data connection, runs the copy, closes it and sends the final reply.</summary>
        private async Task Transfer(Func<Stream, Task> copy)
        {
            TcpClient data;
            if (_passive != null)
            {
                await Reply("150 Opening data connection.");
                var accept = _passive.AcceptTcpClientAsync();
                if (await Task.WhenAny(accept, Task.Delay(30000)).ConfigureAwait(false) != accept)
                {
                    ClosePassive();
                    await Reply("425 Cannot open data connection.");
                    return;
                }
                data = accept.Result;
                ClosePassive();
            }
            else if (_active != null)
            {
                await Reply("150 Opening data connection.");
                data = new TcpClient(_active.AddressFamily);
                await data.ConnectAsync(_active.Address, _active.Port).ConfigureAwait(false);
                _active = null;
            }
            else
            {
                await Reply("425 Use PORT or PASV first.");
                return;
            }
            try
            {
                using (data)
                using (var stream = data.GetStream())
                {
                    await copy(stream).ConfigureAwait(false);
                }
                await Reply("226 Transfer complete.");
            }
            catch (Exception ex)
            {
                await Reply("451 " + ex.Message.Replace("\r", " ").Replace("\n", " "));
            }
        }
    }
}
