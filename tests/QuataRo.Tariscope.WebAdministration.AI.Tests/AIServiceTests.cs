/*
 * Checks that TCPServer raises OnCall only for positive call ids sent as 8-byte values and
 * survives a reset connection, and that Program.Main returns in engine mode.
 */
using QuataRo.Tariscope.WebAdministration.AI.Core;
using System;
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.AI.Tests
{
    public class AIServiceTests
    {
        private static int FreePort()
        {
            // Port 0 lets the system choose a free port; the listener is stopped so that TCPServer
            // can bind the same port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private static async Task SendAsync(int port, long id)
        {
            using var client = new TcpClient();
            await client.ConnectAsync(IPAddress.Loopback, port);
            await client.GetStream().WriteAsync(BitConverter.GetBytes(id));
        }

        [Fact]
        public async Task TCPServer_RaisesOnCallForEachPositiveCallId()
        {
            int port = FreePort();
            var received = new BlockingCollection<long>();
            using var server = new TCPServer(port);
            server.OnCall += (s, e) => received.Add(e.ID);
            using var cts = new CancellationTokenSource();
            // StartAsync runs on the thread pool, and the loop below waits for Listening before
            // any client connects.
            var loop = Task.Run(() => server.StartAsync(cts.Token));
            while (!server.Listening) await Task.Delay(10);

            await SendAsync(port, 0);      // no call id: dropped
            using (var dropped = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp))
            {
                // A client that resets its connection before sending ends only its own call.
                await dropped.ConnectAsync(IPAddress.Loopback, port);
                // Linger enabled with a zero timeout makes disposing the socket send a reset
                // instead of a normal close.
                dropped.LingerState = new LingerOption(true, 0);
            }
            await SendAsync(port, 123456789012);

            Assert.True(received.TryTake(out long id, 5000));
            Assert.Equal(123456789012, id);
            // No second event may arrive within 200 ms, so neither the zero id nor the reset
            // connection produced a call.
            Assert.False(received.TryTake(out _, 200));
        }

        [Fact]
        public void Main_InEngineModeReturnsBeforeStartingTheHost()
        {
            // Main with "--type=4" must return within 10000 ms; a Main that went on to run the
            // host would fail the Wait.
            var main = Task.Run(() => Program.Main(new[] { "--type=4" }));
            Assert.True(main.Wait(10000));
        }
    }
}
