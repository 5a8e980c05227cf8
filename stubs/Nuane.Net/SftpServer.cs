// Small replacement of the Nuane.Net library (not served by NuGet): an SFTP server with the
// members that 029's SFtpServerSourse calls (Keys, Users, Bindings, LogLevel, Start, Stop). The SSH
// transport (key exchange, encryption, password sign-in) comes from the Microsoft.DevTunnels.Ssh
// package; the SFTP subsystem (protocol version 3) is written here and serves each user's folder
// as "/".
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Claims;
using System.Security.Cryptography;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.DevTunnels.Ssh;
using Microsoft.DevTunnels.Ssh.Events;
using Microsoft.DevTunnels.Ssh.Messages;
using DevSshServer = Microsoft.DevTunnels.Ssh.Tcp.SshServer;

namespace Nuane.Net
{
    /// <summary>A user who may sign in with a password; RootPath is served as "/".</summary>
    public class SshUser
    {
        public SshUser(string name, string password, string rootPath)
        {
            Name = name;
            Password = password;
            RootPath = rootPath;
        }

        public string Name { get; }
        public string Password { get; }
        public string RootPath { get; }
    }

    public class SshBinding
    {
        public SshBinding(IPAddress address, int port)
        {
            Address = address;
            Port = port;
        }

        public IPAddress Address { get; }
        public int Port { get; }
    }

    public class SshBindingCollection : List<SshBinding>
    {
        public void Add(IPAddress address, int port)
        {
            Add(new SshBinding(address, port));
        }
    }

    /// <summary>
    /// SFTP server. Only RSA host keys are offered to clients (the SSH transport used here has no DSS).
    /// </summary>
    public class SftpServer : IDisposable
    {
        private DevSshServer _server;

        public List<SshKey> Keys { get; } = new List<SshKey>();
        public List<SshUser> Users { get; } = new List<SshUser>();
        public SshBindingCollection Bindings { get; } = new SshBindingCollection();
        public Nuane.Logging.LogLevel LogLevel { get; set; } = Nuane.Logging.LogLevel.Off;

        public void Start()
        {
            if (_server != null) return;
            var trace = new TraceSource("Nuane.Net.SftpServer", LogLevel == Nuane.Logging.LogLevel.Off ? SourceLevels.Off : SourceLevels.All);
            var server = new DevSshServer(SshSessionConfiguration.Default, trace);
            var hostKeys = Keys.Where(k => k.Algorithm == SshKeyAlgorithm.RSA).Select(k =>
            {
                var pair = new RsaHostKey();
                pair.ImportParameters(((RSA)k.Key).ExportParameters(true));
                return (Microsoft.DevTunnels.Ssh.Algorithms.IKeyPair)pair;
            }).ToArray();
            if (hostKeys.Length == 0)
                throw new InvalidOperationException("The SFTP server needs an RSA host key.");
            server.Credentials = new SshServerCredentials(hostKeys);
            server.SessionAuthenticating += OnAuthenticating;
            server.ChannelOpening += OnChannelOpening;
            _server = server;

            server.TcpListenerFactory = new SeparateStackListenerFactory();
            foreach (var binding in Bindings)
            {
                var accept = server.AcceptSessionsAsync(binding.Port, binding.Address);
                if (accept.IsFaulted) accept.GetAwaiter().GetResult();
            }
        }

        /// <summary>
        /// An RSA host key whose public key blob always names its key type "ssh-rsa" (RFC 8332),
        /// whatever rsa-sha2 signature algorithm the session agreed on.
        /// </summary>
        private class RsaHostKey : Microsoft.DevTunnels.Ssh.Algorithms.Rsa.KeyPair, Microsoft.DevTunnels.Ssh.Algorithms.IKeyPair
        {
            public RsaHostKey() : base(null)
            {
            }

            Microsoft.DevTunnels.Ssh.Buffer Microsoft.DevTunnels.Ssh.Algorithms.IKeyPair.GetPublicKeyBytes(string algorithmName)
            {
                return GetPublicKeyBytes(KeyAlgorithmName);
            }
        }

        /// <summary>
        /// An IPv6 listener takes IPv6 only, so that "any" bindings of both families can share a port.
        /// </summary>
        private class SeparateStackListenerFactory : Microsoft.DevTunnels.Ssh.Tcp.ITcpListenerFactory
        {
            public Task<TcpListener> CreateTcpListenerAsync(IPAddress localIPAddress, int localPort, bool canChangePort, TraceSource trace, CancellationToken cancellation)
            {
                var listener = new TcpListener(localIPAddress, localPort);
                if (localIPAddress.AddressFamily == AddressFamily.InterNetworkV6)
                    listener.Server.DualMode = false;
                listener.Start();
                return Task.FromResult(listener);
            }
        }

        public void Stop()
        {
            _server?.Dispose();
            _server = null;
        }

        public void Dispose()
        {
            Stop();
        }

        private void OnAuthenticating(object sender, SshAuthenticatingEventArgs e)
        {
            if (e.AuthenticationType != SshAuthenticationType.ClientPassword) return;
            var user = Users.FirstOrDefault(u => u.Name == e.Username && u.Password == e.Password);
            if (user == null) return;
            var identity = new ClaimsIdentity(new[] { new Claim(ClaimTypes.Name, user.Name) }, "password");
            e.AuthenticationTask = Task.FromResult(new ClaimsPrincipal(identity));
        }

        private void OnChannelOpening(object sender, SshChannelOpeningEventArgs e)
        {
            if (e.Channel.ChannelType != SshChannel.SessionChannelType) return;
            var channel = e.Channel;
            var stream = new SshStream(channel);
            var subsystem = new TaskCompletionSource<bool>();
            channel.Request += (s, r) =>
            {
                // Only the SFTP subsystem is served; shells and commands are refused.
                if (r.RequestType == "subsystem" && !subsystem.Task.IsCompleted)
                {
                    r.IsAuthorized = true;
                    subsystem.TrySetResult(true);
                }
            };
            _ = Task.Run(async () =>
            {
                await subsystem.Task.ConfigureAwait(false);
                var principal = channel.Session.Principal;
                var user = Users.FirstOrDefault(u => u.Name == principal?.Identity?.Name);
                if (user == null)
                {
                    await channel.CloseAsync(CancellationToken.None).ConfigureAwait(false);
                    return;
                }
                try
                {
                    await new SftpSubsystem(stream, user.RootPath).RunAsync().ConfigureAwait(false);
                }
                catch
                {
                    // The client went away.
                }
                try { await channel.CloseAsync(CancellationToken.None).ConfigureAwait(false); } catch { }
            });
        }
    }
}
