/*
 * Listens on a TCP port on all interfaces and turns each connection into an id event. For each
 * accepted client it reads up to eight bytes, reads them as a 64-bit integer and raises OnCall
 * when the value is positive. StartAsync accepts one client at a time until its linked token is
 * cancelled. When the loop ends, it stops the listener and clears Listening. Stop and Dispose only
 * request cancellation, and the loop checks for it between connections.
 */
using QuataRo.Tariscope.WebAdministration.AI.Events;
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.AI.Core
{
    class TCPServer : IDisposable
    {
        readonly TcpListener Listener;
        CancellationTokenSource TokenSource;
        CancellationToken Token;

        public bool Listening { get; set; }

        public event NewCallEventHandler OnCall;
        public TCPServer(int Port)
        {
            Listener = new TcpListener(IPAddress.Any, Port);
        }
        public async Task StartAsync(CancellationToken? token = null)
        {
            // Linking to the caller's token lets either the caller or Stop end the loop; a null
            // token becomes a default token that is never cancelled.
            TokenSource = CancellationTokenSource.CreateLinkedTokenSource(token ?? default);
            Token = TokenSource.Token;

            Listener.Start();
            Listening = true;

            try
            {
                while (!Token.IsCancellationRequested)
                {
                    // Each iteration is awaited before the next accept, so connections are handled
                    // one after another.
                    await Task.Run(async () =>
                    {
                        var client = await Listener.AcceptTcpClientAsync();
                        byte[] bytes = new byte[8];
                        using var stream = client.GetStream();

                        try
                        {
                            await stream.ReadAsync(bytes, 0, bytes.Length);
                        }
                        catch (IOException)
                        {
                            // A dropped or reset connection ends only this call.
                            return;
                        }
                        // A read shorter than eight bytes leaves the rest as zeros; byte order is
                        // the platform's, so on little-endian bytes 05 00 00 00 00 00 00 00 give
                        // 5.
                        var Id = BitConverter.ToInt64(bytes, 0);
                        if (Id > 0)
                        {
                            OnCall?.Invoke(this, new NewCallEventArgs(Id));
                        }
                    }, Token);
                }
            }
            finally
            {
                Listener.Stop();
                Listening = false;
            }
        }
        public void Stop()
        {
            TokenSource?.Cancel();
        }
        public void Dispose()
        {
            Stop();
        }

    }
}
