/*
 * Runs ObserverService against a HubHost started in-process, reaching its private members by
 * reflection. InitializeAsync points Program's static MainUrl at the hub, gives each run a random
 * profile name and sets the connection string. It also installs an idle reconnect timer and builds
 * the gRPC clients. Report waits for a named call recorded by the hub and returns its request.
 * Program's properties are static and shared, and xUnit runs tests of the same "Observer"
 * collection one after another, which keeps them from clashing with ObserverServiceTests.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Observers;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Observer.Tests
{
    /// <summary>
    /// The observer with its gRPC clients on a real channel to a local hub (034's services, no
    /// licence key, so the hub answers every report with InvalidLicense and keeps it). Registration
    /// needs a valid licence, so the observer starts behind it, with the SQL Server stand-in's
    /// connection string as the hub would have given it.
    /// </summary>
    [Collection("Observer")]
    public sealed class ObserverHubTests : IAsyncLifetime
    {
        /// <summary>
        /// Selects non-public instance members, which is how Set and Call reach the service's
        /// private fields and methods.
        /// </summary>
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        private readonly SqlServerStandIn sql = new SqlServerStandIn();
        private readonly ObserverService observer = new ObserverService();
        /// <summary>
        /// A fresh folder per test instance; DisposeAsync removes it recursively and ignores any
        /// error.
        /// </summary>
        private readonly string cdrPath = Path.Combine(Path.GetTempPath(), "observer-" + Path.GetRandomFileName());
        private HubHost hub;

        public async Task InitializeAsync()
        {
            hub = await HubHost.StartAsync();
            // Set through reflection on static properties, so the values stay in effect
            // process-wide until another test sets them again.
            typeof(Program).GetProperty(nameof(Program.MainUrl)).SetValue(null, hub.Url);
            typeof(Program).GetProperty(nameof(Program.ProfileName)).SetValue(null, "PBX " + Path.GetRandomFileName());
            typeof(ObserverService).GetProperty(nameof(ObserverService.ConnectionString)).SetValue(observer, sql.ConnectionString);
            // A Timer built from a callback alone has infinite due time and period, so it never
            // fires but leaves the field non-null.
            Set("DatasourceReconnectTimer", new Timer(_ => { }));
            // Called last, after the hub URL and the connection string are in place.
            Call("InitClients");
        }

        public async Task DisposeAsync()
        {
            // Close is guarded so a source that never opened or fails to close does not stop the
            // rest of the teardown.
            try { observer.Datasource?.Close(); } catch { }
            observer.Dispose();
            await hub.DisposeAsync();
            sql.Dispose();
            try { Directory.Delete(cdrPath, true); } catch { }
        }

        private void Set(string field, object value) => typeof(ObserverService).GetField(field, Private).SetValue(observer, value);

        private object Call(string method, params object[] args) => typeof(ObserverService).GetMethod(method, Private).Invoke(observer, args);

        private T Report<T>(string method)
        {
            // A null result fails the test; otherwise the response must carry InvalidLicense and
            // the request is returned for further checks.
            var call = hub.Received.Wait<T>(method);
            Assert.NotNull(call);
            Assert.Equal(ErrorType.InvalidLicense, ((ReportResponse)call.Value.Response).Error);
            return call.Value.Request;
        }

        [Fact]
        public async Task ProfileFileIsLoadedAsAtStart_AndItsSourceIsReportedConnected()
        {
            // Binding to port 0 lets the system pick a free UDP port, which is released when the
            // probe is disposed so the data source can take it.
            int port;
            using (var probe = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp))
            {
                probe.Bind(new IPEndPoint(IPAddress.Loopback, 0));
                port = ((IPEndPoint)probe.LocalEndPoint).Port;
            }
            string profileFile = Path.Combine(TariscopeSettings.Configurations.ObserversConfigPath, Program.ProfileName + ".json");
            string source = new UDPServerSourceSettings { Port = port, AddCrLf = true }.ToString();
            var profile = new ObserverConfiguration
            {
                EquipmentId = 3,
                CdrPath = cdrPath,
                NewFilePeriod = AutoCreatePeriod.DontCreate,
                DataSourceType = "UDP",
                DataSourceConfiguration = source,
            };
            // Saved as the web server saves a profile, its source settings encrypted.
            profile.Encrypt();
            // Written into the observers folder under Program.ProfileName, where the local
            // configuration is looked up.
            File.WriteAllText(profileFile, JsonConvert.SerializeObject(profile));

            try
            {
                await (Task)Call("LoadLocalConfiguration");
            }
            finally
            {
                // The file is removed right after loading, so the later steps work only from the
                // configuration already held in memory.
                File.Delete(profileFile);
            }
            // Scripts are set up before the data source, matching the start order.
            Call("InitScripts");
            await (Task)Call("InitDatasource");

            Assert.Equal("UDP", observer.Datasource.InterfaceName);
            Assert.Equal(source, observer.Datasource.Configuration);
            // Opening the source makes the observer report DatasourceConnect, which the hub
            // records and answers.
            Assert.Equal(Program.InstanceName, Report<Report>("DatasourceConnect").InstanceName);
        }

        [Fact]
        public void NewCall_IsReportedToTheHub_AndALimitedOneRunsTheRestrictionQueue()
        {
            // A concurrent queue, since logger events can be raised from threads other than the
            // test's.
            var logged = new ConcurrentQueue<string>();
            Logger.EventAddedHandler log = (level, text) => logged.Enqueue(text);
            Logger.Instance.EventAdded += log;
            // The configuration is set directly instead of being loaded from a file.
            Set("Configuration", new ObserverConfiguration { EquipmentId = 3, CdrPath = cdrPath });
            var limited = new ReturnCall();
            // The return code is given as the string "2" in the call's fields.
            limited.Fields.Add("returncode", "2");

            try
            {
                // As the parser raises it once the call is saved with its new id.
                Call("ObserverServiceParserNewCall", null, new NewCallEventArgs { Id = 90417, content = limited });

                // One new call yields two reports, CdrReceived and CallReceived, and the latter
                // carries the id 90417 given in the event.
                Assert.Equal(Program.InstanceName, Report<Report>("CdrReceived").InstanceName);
                var report = Report<CallReport>("CallReceived");
                Assert.Equal(Program.InstanceName, report.InstanceName);
                Assert.Equal(90417, report.CallId);
            }
            finally
            {
                // Logger.Instance is static, so the handler is removed even on failure to keep it
                // from collecting messages in later tests.
                Logger.Instance.EventAdded -= log;
            }
            // Return code 2 (limit reached) makes the observer read its equipment's restriction
            // queue; the stand-in has no procedures, so the read fails and is logged.
            Assert.Contains(logged, x => x.Contains("The stored procedure 'ab_engine_limiting_getqueue' doesn't exist."));
        }
    }
}
