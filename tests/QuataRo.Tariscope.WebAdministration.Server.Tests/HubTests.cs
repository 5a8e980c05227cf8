/*
 * Tests the main server's hub and streamer gRPC services, both over a loopback channel shared
 * through a class fixture and directly on fresh MainServer objects. Over gRPC, a hub without a
 * licence key refuses register, ping and connection-string calls with InvalidLicense, so the
 * registry and report-queue tests call MainServer in process instead. Streaming needs a set order:
 * the subscriber's writer must appear in SubscriberWritersMap before an event is posted, and
 * posting after unsubscribe throws.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Google.Protobuf.WellKnownTypes;
using Grpc.Net.Client;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Server.Tests
{
    /// <summary>
    /// The main server's gRPC services on a Kestrel host on loopback, as the web server maps them.
    /// </summary>
    public sealed class ServerFixture : IAsyncLifetime
    {
        /// <summary>
        /// IClassFixture starts one hub for the HubTests class, and every test in it reuses the
        /// same channel.
        /// </summary>
        private HubHost hub;
        public GrpcChannel Channel { get; private set; }
        public MainServer MainServer => hub.MainServer;

        public async Task InitializeAsync()
        {
            hub = await HubHost.StartAsync();
            Channel = GrpcChannel.ForAddress(hub.Url);
        }

        public async Task DisposeAsync()
        {
            Channel.Dispose();
            await hub.DisposeAsync();
        }
    }

    public class HubTests : IClassFixture<ServerFixture>
    {
        private readonly ServerFixture server;

        public HubTests(ServerFixture server)
        {
            this.server = server;
        }

        /// <summary>
        /// Builds a new description on each access. The same instance name is used for register,
        /// ping and unregister.
        /// </summary>
        private static TariscopeService Scheduler => new TariscopeService { InstanceName = "TariscopeScheduler", ServiceType = ServiceType.Scheduler };

        [Fact]
        public async Task WithoutAKeyTheHubAnswersInvalidLicense()
        {
            var client = new Hub.Hub.HubClient(server.Channel);

            var register = await client.RegisterAsync(new RegisterRequest { TariscopeService = Scheduler });
            Assert.Equal(RegisterResponse.ResultOneofCase.Error, register.ResultCase);
            Assert.Equal(ErrorType.InvalidLicense, register.Error);

            var ping = await client.PingAsync(new PingRequest { InstanceName = "TariscopeScheduler" });
            Assert.Equal(ErrorType.InvalidLicense, ping.Error);

            var connection = await client.GetConnectionStringAsync(new ConnectionStringRequest());
            Assert.Equal(ConnectionStringResponse.ResultOneofCase.Error, connection.ResultCase);
            Assert.Equal(ErrorType.InvalidLicense, connection.Error);

            // Unregister answers with Empty even though the registration was refused.
            Assert.IsType<Empty>(await client.UnregisterAsync(new UnregisterRequest { TariscopeService = Scheduler }));
        }

        [Fact]
        public void RegisteredServiceIsPingedUntilItUnregisters()
        {
            // Behind the licence gate: the registry itself.
            var main = new MainServer();

            // A fresh MainServer, not the fixture's, so registry state from other tests cannot
            // leak in. An unknown instance answers NotRegistered.
            Assert.Equal(ErrorType.NotRegistered, main.PingService(new PingRequest { InstanceName = "Observer.Main" }).Error);

            // Once registered, the instance pings successfully, reads as online and, being of
            // Observer type, is listed by GetObservers.
            main.RegisterService(new RegisterRequest { TariscopeService = new TariscopeService { InstanceName = "Observer.Main", ServiceType = ServiceType.Observer } });
            Assert.True(main.PingService(new PingRequest { InstanceName = "Observer.Main" }).Success);
            Assert.True(main.IsOnline("Observer.Main"));
            Assert.Equal("Observer.Main", Assert.Single(main.GetObservers()).InstanceName);

            // Unregistering reverses all three checks.
            main.UnregisterService(new UnregisterRequest { TariscopeService = new TariscopeService { InstanceName = "Observer.Main", ServiceType = ServiceType.Observer } });
            Assert.Equal(ErrorType.NotRegistered, main.PingService(new PingRequest { InstanceName = "Observer.Main" }).Error);
            Assert.False(main.IsOnline("Observer.Main"));
            Assert.Empty(main.GetObservers());
        }

        [Fact]
        public async Task PostedEventReachesTheSubscribedService()
        {
            // RunContinuationsAsynchronously keeps the test's continuation from running inline on
            // the thread that raises OnEvent.
            var received = new TaskCompletionSource<Streamer.Event>(TaskCreationOptions.RunContinuationsAsynchronously);
            var subscriber = new Subscriber(new Streamer.Streamer.StreamerClient(server.Channel));
            subscriber.OnEvent += (s, e) => received.TrySetResult(e.Event);

            var subscription = subscriber.Subscribe("Observer.Events", CancellationToken.None);
            // Subscribe returns before the server has recorded the stream, and posting to a name
            // with no writer throws (see the end of this test). The loop therefore polls
            // SubscriberWritersMap for up to 5 s (100 × 50 ms).
            for (int i = 0; i < 100 && !server.MainServer.SubscriberWritersMap.ContainsKey("Observer.Events"); i++)
                await Task.Delay(50);

            // No detail value is passed for int, and the event arrives with DetailJson "0".
            server.MainServer.PostServiceEvent<int>("Observer.Events", EventType.GetLog);

            var e = await received.Task.WaitAsync(TimeSpan.FromSeconds(10));
            Assert.Equal(EventType.GetLog, e.Type);
            Assert.Equal("0", e.DetailJson);

            subscriber.Unsubscribe();
            await subscription.WaitAsync(TimeSpan.FromSeconds(10));
            // Once the subscription has ended, the name no longer has a writer, so posting to it
            // throws Exception.
            Assert.Throws<Exception>(() => server.MainServer.PostServiceEvent<int>("Observer.Events", EventType.NewCall));
        }

        [Fact]
        public async Task UploadedLogLandsInTheServersRemoteLogFolder()
        {
            // An observer on another machine names the file by its own remote log folder.
            string sent = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "Remote", "Observer.Upload.log");
            // The client sends the path as the observer sees it. The file must turn up under this
            // server's ObserversRemoteLogPath with the same name, and it is deleted first so a
            // leftover copy cannot pass the test.
            string kept = Path.Combine(TariscopeSettings.Logs.ObserversRemoteLogPath, "Observer.Upload.log");
            File.Delete(kept);

            var client = new Hub.Hub.HubClient(server.Channel);
            using (var upload = client.UploadLog())
            {
                await upload.RequestStream.WriteAsync(new LogUploadRequest { FileName = sent, Content = Google.Protobuf.ByteString.CopyFromUtf8("started") });
                await upload.RequestStream.CompleteAsync();
                Assert.True((await upload.ResponseAsync).Success);
            }

            Assert.Equal("started", File.ReadAllText(kept));
            // Nothing is created at the sender's path on this machine.
            Assert.False(File.Exists(sent));
            File.Delete(kept);
        }

        [Fact]
        public void QueuedReportIsAnnouncedToTheReporterAndPoppedOnce()
        {
            var main = new MainServer();
            // The run data is owned by user "admin". The same user name is used to list states and
            // to pop the request.
            var data = new Reporting.Models.ReportRunData(new Reporting.Models.ReportPageSettings(), "/reports/calls.rdl", "{}", "PDF", "/tmp", "admin");

            string id = main.ReportQueue(data);
            main.UpdateReportState(id, Reporter.ReportStateType.Completed);

            var state = Assert.Single(main.GetReportsStates("admin"));
            Assert.Equal(Reporter.ReportStateType.Completed, state.State);
            Assert.Equal("/reports/calls.rdl", state.ReportFilePath);

            // The first pop returns the request and removes it. A second pop with the same id
            // returns null, after which the user's state list is empty.
            Assert.NotNull(main.ReportPop("admin", id));
            Assert.Null(main.ReportPop("admin", id));
            Assert.Empty(main.GetReportsStates("admin"));
        }
    }
}
