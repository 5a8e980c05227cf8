/*
 * Drives ObserverService's data path over a loopback UDP port with no main server listening.
 * RecordingCallsController keeps parsed calls in memory. Start sets the private profile, reconnect
 * timer and database flag by reflection, then calls InitClients, InitScripts and InitDatasource in
 * that order. Each test sends raw text with SendUdp and polls with WaitUntil for the calls or
 * files it expects. The three scenarios are: database up, where data is archived and parsed;
 * database down, where it also lands in a .cdr.tmp file; and an open-port script that waits on
 * received data. Dispose closes the source and removes the CDR folder.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Observer.Tests
{
    /// <summary>
    /// Keeps the calls the parser saves instead of writing them to the database.
    /// </summary>
    internal sealed class RecordingCallsController : ICallsController
    {
        /// <summary>
        /// Used only to create CallItem instances; saving never reaches it.
        /// </summary>
        private readonly CallsController _real;
        public readonly List<CallItem> Saved = new List<CallItem>();

        public RecordingCallsController(ParserBase parser) { _real = new CallsController(null, parser); }

        public CallItem CreateCall() => _real.CreateCall();
        /// <summary>
        /// Locked because the data source's thread adds calls while the test reads the list, and
        /// the test takes the same lock.
        /// </summary>
        public void Save(CallItem newCall, Action<SqlConnection> saveExtendedAction = null) { lock (Saved) Saved.Add(newCall); }
        /// <summary>
        /// Routed to Save synchronously, so a call is in Saved as soon as the parser hands it over;
        /// the extended and after-add actions are dropped.
        /// </summary>
        public void SaveAsync(CallItem newCall, Action<SqlConnection> saveExtendedAction = null, Action[] afterAddAction = null) => Save(newCall);
        public void SaveExtendedInfo(string[] fieldValues, long callId, DbCommand cmdSaveExtended) { }
        public void UpdateParent(SqlConnection cn, long id, long newParentId, RecordTypeEnum? newRecordType = null) { }
        public void Flush() { }
    }

    /// <summary>
    /// The observer's job behind the licence gate: registration with the main server needs a valid
    /// licence, so the test starts where StartAsync goes on after it, with the profile in place.
    /// The main server's address is a closed loopback port, so the status reports fail and are
    /// logged, as they are when the main server is away.
    /// </summary>
    [Collection("Observer")]
    public sealed class ObserverServiceTests : IDisposable
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        /// <summary>
        /// One LG GHX-46 style row: the asserts read 201 as the originator, 00:02:30 as 150
        /// seconds, "10:00 15/03/24" as the call time and 5551234 as the dialed number.
        /// </summary>
        private const string LgRow = "201 5 00:02:30 10:00 15/03/24 O 5551234";

        private readonly string _cdrPath = Path.Combine(Path.GetTempPath(), "observer-" + Path.GetRandomFileName());
        private readonly ObserverService _observer = new ObserverService();
        /// <summary>
        /// Chosen once per test instance and used both in the profile and by SendUdp, so both sides
        /// use the same port.
        /// </summary>
        private readonly int _port = FreePort(SocketType.Dgram, ProtocolType.Udp);

        public ObserverServiceTests()
        {
            // A TCP port that was free when probed, so status reports to this address are refused.
            typeof(Program).GetProperty(nameof(Program.MainUrl)).SetValue(null, "http://127.0.0.1:" + FreePort(SocketType.Stream, ProtocolType.Tcp));
            typeof(Program).GetProperty(nameof(Program.ProfileName)).SetValue(null, "PBX " + Path.GetRandomFileName());
            Directory.CreateDirectory(_cdrPath);
        }

        /// <summary>
        /// Binding to port 0 makes the system assign a free port; the socket is closed on return,
        /// so the port is free but not reserved.
        /// </summary>
        private static int FreePort(SocketType type, ProtocolType protocol)
        {
            using var s = new Socket(AddressFamily.InterNetwork, type, protocol);
            s.Bind(new IPEndPoint(IPAddress.Loopback, 0));
            return ((IPEndPoint)s.LocalEndPoint).Port;
        }

        private void Set(string field, object value) => typeof(ObserverService).GetField(field, Private).SetValue(_observer, value);

        private object Call(string method) => typeof(ObserverService).GetMethod(method, Private).Invoke(_observer, null);

        /// <summary>
        /// EveryDay makes the CDR files carry the current date, as CdrFile expects.
        /// </summary>
        private ObserverConfiguration Profile(params MediationAction[] openPortActions)
        {
            var profile = new ObserverConfiguration
            {
                EquipmentId = 1,
                CdrPath = _cdrPath,
                NewFilePeriod = AutoCreatePeriod.EveryDay,
                DataSourceType = "UDP",
                DataSourceConfiguration = new UDPServerSourceSettings { Port = _port, AddCrLf = true }.ToString(),
            };
            // Actions here run when the data source opens its port.
            profile.OpenPortAction.AddRange(openPortActions);
            return profile;
        }

        /// <summary>
        /// Loads the profile's scripts, the given parser and the data source as StartAsync does.
        /// </summary>
        private async Task Start(ObserverConfiguration profile, bool databaseAvailable, ParserBase parser = null)
        {
            Set("Configuration", profile);
            Set("DatasourceReconnectTimer", new Timer(_ => { }));
            // This flag decides between parsing at once and buffering into the .cdr.tmp file, as
            // the first two tests show.
            Set("IsDatabaseAvailable", databaseAvailable);
            Call("InitClients");
            Call("InitScripts");
            // A given parser replaces the observer's own after InitScripts and before the source
            // starts feeding data; with null it is left as it is.
            if (parser != null)
            {
                Set("Parser", parser);
            }
            await (Task)Call("InitDatasource");
        }

        private void SendUdp(string text)
        {
            // The text goes out as one ASCII datagram to the observer's loopback port.
            using var client = new UdpClient();
            var data = Encoding.ASCII.GetBytes(text);
            client.Send(data, data.Length, new IPEndPoint(IPAddress.Loopback, _port));
        }

        /// <summary>
        /// Polls up to 100 times at 50 ms, about five seconds, then checks once more and returns
        /// the result instead of throwing, so the caller's Assert.True reports a timeout.
        /// </summary>
        private static bool WaitUntil(Func<bool> condition)
        {
            for (int i = 0; i < 100 && !condition(); i++)
            {
                Thread.Sleep(50);
            }
            return condition();
        }

        /// <summary>
        /// Profile name, then today's date as eight digits, then the extension, for example the
        /// profile name followed by the date and ".cdr".
        /// </summary>
        private string CdrFile(string extension) => Path.Combine(_cdrPath, Program.ProfileName + DateTime.Now.ToString("yyyyMMdd") + extension);

        [Fact]
        public async Task DataOnTheUdpSourceIsArchivedAndParsedIntoACall_WhileTheDatabaseIsUp()
        {
            // The parser plug-in is found by name beside the parser base, as ParsersFactory loads it.
            var parser = ParsersFactory.GetParser("LG GHX-46");
            Assert.NotNull(parser);
            var writer = new RecordingCallsController(parser);
            // Parsed calls go to the recording writer; ActivePbxId is 1, as is the profile's
            // EquipmentId.
            parser.DatabaseWriter = writer;
            parser.ActivePbxId = 1;

            await Start(Profile(), databaseAvailable: true, parser);
            Assert.Equal("UDP", _observer.Datasource.InterfaceName);
            // Padded to 70 characters; the archive must hold exactly this text plus the CRLF that
            // AddCrLf appends.
            SendUdp(LgRow.PadRight(70));

            Assert.True(WaitUntil(() => { lock (writer.Saved) return writer.Saved.Count == 1; }));
            var call = writer.Saved[0];
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), call.CallDateTime);
            // 00:02:30 traces to 2 × 60 + 30 = 150 seconds.
            Assert.Equal(150, call.CallDurationSeconds);
            Assert.Equal("201", call.Originator);
            Assert.Equal("5551234", call.Dialnumber);
            Assert.Equal(LgRow.PadRight(70) + "\r\n", File.ReadAllText(CdrFile(".cdr")));
            // With the database up, nothing is left in the buffer file.
            Assert.False(File.Exists(CdrFile(".cdr.tmp")));
        }

        [Fact]
        public async Task DataIsBufferedForLaterWhileTheDatabaseIsDown()
        {
            await Start(Profile(), databaseAvailable: false);

            // Sent unpadded, since this test only checks the buffering and never parses the row.
            SendUdp(LgRow);

            Assert.True(WaitUntil(() => File.Exists(CdrFile(".cdr.tmp"))));
            // The row plus CRLF is both buffered in .cdr.tmp and archived in .cdr.
            Assert.True(WaitUntil(() => File.ReadAllText(CdrFile(".cdr.tmp")) == LgRow + "\r\n"));
            Assert.Equal(LgRow + "\r\n", File.ReadAllText(CdrFile(".cdr")));
        }

        [Fact]
        public async Task TheOpenPortScriptRunsWhenTheSourceOpens_AndWaitsForTheDataItReceives()
        {
            string result = Path.Combine(_cdrPath, "result.txt");
            string script = Path.Combine(_cdrPath, "open.cs");
            // Compiled at run time: the script waits up to 5000 ms for READY, takes what is left
            // of the received buffer and writes "ready|rest|profile name" to the result file.
            File.WriteAllText(script, @"
using System.IO;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Interfaces;

public class OpenPort : IScript
{
    private IScriptHost _host;
    public void Init(IScriptHost host) { _host = host; }
    public void Main(object parameters)
    {
        bool ready = _host.WaitFor(""READY"", 5000);
        string rest = System.Text.Encoding.ASCII.GetString(_host.GetReceivedBufferBlock());
        File.WriteAllText(@""" + result + @""", ready + ""|"" + rest.Trim() + ""|"" + _host.ProfileName);
    }
}");

            await Start(Profile(new MediationAction { ScriptPath = script }), databaseAvailable: false);
            // Sending only once the open-port script is running ensures the data arrives while
            // WaitFor is listening.
            Assert.True(WaitUntil(() => Scripting.Extensions.RunningScript != null));
            // Expected outcome: WaitFor finds READY, and the remaining block holds " go" after the
            // prompt, which trims to "> go".
            SendUdp("login: READY> go");

            Assert.True(WaitUntil(() => File.Exists(result)));
            // The file can exist before its content is fully written, so this gives the script's
            // write time to finish.
            Thread.Sleep(100);
            Assert.Equal("True|> go|" + Program.ProfileName, File.ReadAllText(result));
        }

        public void Dispose()
        {
            // Close is guarded so a failure here does not skip disposing the observer and deleting
            // the folder.
            try { _observer.Datasource?.Close(); } catch { }
            _observer.Dispose();
            try { Directory.Delete(_cdrPath, true); } catch { }
        }
    }
}
