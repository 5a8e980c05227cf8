/*
 * Runs one cycle of each AI service against a local hub and checks what the cycle produces: a mail
 * held by the hub, log events, or the rescheduled run saved in its settings file. InitializeAsync
 * creates the temp folder, starts the hub and points Program.MainUrl at it; DisposeAsync stops the
 * hub, the database and the folder. Each test writes a profile through Settings, assigns the file
 * to the matching TariscopeSettings path and then calls StartBehindRegistration. That helper sets
 * the private ConnectionString, calls InitClients and finally invokes the named private init
 * method.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading.Tasks;
using Newtonsoft.Json;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.AI.Services;
using QuataRo.Tariscope.WebAdministration.Server;
using QuataRo.Tariscope.WebAdministration.Server.Hub;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.AI.Tests
{
    /// <summary>
    /// One cycle of each AI service. Registration with the hub needs a valid licence, so each
    /// service starts behind it: its hub client points at a local hub (034's services, no licence
    /// key), its connection string at the SQL Server stand-in, its settings file at a temp file,
    /// and its own Init method starts the cycle. The mail it sends goes to the hub, which keeps it.
    /// </summary>
    [Collection("AI")]
    public sealed class AIServiceCycleTests : IAsyncLifetime
    {
        /// <summary>
        /// Binding flags for the private instance members reached through reflection.
        /// </summary>
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        private readonly string folder = Path.Combine(Path.GetTempPath(), "ai-" + Path.GetRandomFileName());
        private readonly SqlServerStandIn sql = new SqlServerStandIn();
        private HubHost hub;

        public async Task InitializeAsync()
        {
            Directory.CreateDirectory(folder);
            hub = await HubHost.StartAsync();
            // MainUrl is static, so the target passed to SetValue is null.
            typeof(Program).GetProperty(nameof(Program.MainUrl)).SetValue(null, hub.Url);
        }

        public async Task DisposeAsync()
        {
            await hub.DisposeAsync();
            sql.Dispose();
            // Errors during deletion are swallowed, for example when a file is still held open.
            try { Directory.Delete(folder, true); } catch { }
        }

        private string Settings(object profile)
        {
            // A random name gives each profile its own file in the test folder.
            string file = Path.Combine(folder, Path.GetRandomFileName() + ".json");
            File.WriteAllText(file, JsonConvert.SerializeObject(profile));
            return file;
        }

        private void StartBehindRegistration(object service, string init)
        {
            service.GetType().GetProperty("ConnectionString", Private).SetValue(service, sql.ConnectionString);
            service.GetType().GetMethod("InitClients", Private).Invoke(service, null);
            service.GetType().GetMethod(init, Private).Invoke(service, null);
        }

        [Fact]
        public void ForecastingCycle_MailsTheResultAndMovesTheNextRunOnAMonth()
        {
            // The chained assignment sets both the configured prediction path and the local file
            // used for polling.
            string file = TariscopeSettings.Configurations.PredictionConfigPath = Settings(new PredictionProfile
            {
                ActionDay = DateTime.Now.AddDays(-1),
                Grouping = GroupingType.Nothing,
                SendEmail = true,
                EmailAdresses = "finance@example.com",
                EmailSubject = "Forecast",
                EmailBody = "Abnormal: {body}",
            });
            using var service = new ForecastingService();

            StartBehindRegistration(service, "InitPrediction");

            // Blocks until the hub holds a mail, with 30000 as the wait limit.
            var mail = hub.Mail(30000);
            Assert.Equal("finance@example.com", mail.Address);
            Assert.Equal("Forecast", mail.Subject);
            // The {body} placeholder is replaced by "No abnormal abonents" when nothing abnormal
            // is found.
            Assert.Equal("Abnormal: No abnormal abonents", mail.Body);
            // Polls up to 50 times 100 ms, about 5 s, until the saved ActionDay moves past now; a
            // read during a rewrite gives MinValue and keeps the loop going.
            for (int i = 0; i < 50 && ActionDay(file) < DateTime.Now; i++)
                System.Threading.Thread.Sleep(100);
            // The next run must fall one month from today, compared by date only.
            Assert.Equal(DateTime.Now.AddMonths(1).Date, ActionDay(file).Date);
        }

        /// <summary>
        /// The saved profile's next run. The service saves by deleting the file and writing it
        /// anew, so a read in between finds no whole profile yet.
        /// </summary>
        private static DateTime ActionDay(string file)
        {
            try
            {
                // A file that deserialises to null also gives MinValue.
                return JsonConvert.DeserializeObject<PredictionProfile>(File.ReadAllText(file))?.ActionDay ?? DateTime.MinValue;
            }
            catch (Exception e) when (e is IOException || e is JsonException)
            {
                return DateTime.MinValue;
            }
        }

        [Fact]
        public void WatchdogCycle_WeighsTheSilenceAgainstThePredictionAndSchedulesTheNext()
        {
            var reported = new System.Collections.Concurrent.ConcurrentQueue<string>();
            Logger.EventAddedHandler report = (level, text) => reported.Enqueue(text);
            // The handler is attached before the service starts so that early events are caught,
            // and it is detached in finally because Logger.Instance is shared.
            Logger.Instance.EventAdded += report;
            TariscopeSettings.Configurations.WatchdogConfigPath = Settings(new SilenceCycleProfile
            {
                DivisionType = DayDivisionType.OneHour,
                ActionIntervalSec = 120,
            });
            using var service = new WatchdogService();

            try
            {
                StartBehindRegistration(service, "InitWatchdog");

                // Waits up to 300 times 100 ms, about 30 s, for the scheduling message.
                for (int i = 0; i < 300 && !reported.Contains("Next start after 120 seconds"); i++)
                    System.Threading.Thread.Sleep(100);
            }
            finally
            {
                Logger.Instance.EventAdded -= report;
            }
            // With no call and no prediction in the database, the silence counts as the whole hour
            // and nothing was predicted, so there is no deviation and no alert.
            Assert.Contains($"Real interval: 3600, Predicted interval: {float.MaxValue}, Deviation: 0%", reported);
            Assert.Contains("Next start after 120 seconds", reported);
            // Waits 500 for a SendEmail message; null means no alert mail was sent.
            Assert.Null(hub.Received.Wait<SendEmailReuest>("SendEmail", 500));
        }

        [Fact]
        public async Task GuardianCycle_AlertsACallWithNoSubscriber()
        {
            int port;
            using (var probe = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp))
            {
                // Binding to port 0 lets the system pick a free loopback port; the probe is
                // released when the using block ends, so the service can listen on that port.
                probe.Bind(new IPEndPoint(IPAddress.Loopback, 0));
                port = ((IPEndPoint)probe.LocalEndPoint).Port;
            }
            TariscopeSettings.Configurations.GuardianConfigPath = Settings(new FraudProfile
            {
                TCPPort = port,
                SendEmail = true,
                EmailAdresses = "security@example.com",
                EmailSubject = "Fraud",
                NextMaintenance = DateTime.Now.AddDays(1),
            });
            // The service is stopped with StopAsync at the end instead of being disposed.
            var service = new GuardianService();

            StartBehindRegistration(service, "InitFraud");
            using (var client = new TcpClient())
            {
                for (int i = 0; i < 50 && !client.Connected; i++)
                {
                    // Retries up to 50 times, waiting 100 ms after each refusal, because the
                    // service starts listening asynchronously.
                    try { await client.ConnectAsync(IPAddress.Loopback, port); } catch (SocketException) { await Task.Delay(100); }
                }
                // Sends the call id as an 8-byte long in the machine's byte order, as BitConverter
                // produces it.
                await client.GetStream().WriteAsync(BitConverter.GetBytes(4711L));
            }

            var mail = hub.Mail(30000);
            Assert.Equal("security@example.com", mail.Address);
            // Id 4711 has no subscriber in the database, so the service reports it as
            // CallWithoutAbonent.
            Assert.Equal("Fraud is likely detected: Type - CallWithoutAbonent, Call ID - 4711", mail.Body);
            await service.StopAsync(default);
        }
    }
}
