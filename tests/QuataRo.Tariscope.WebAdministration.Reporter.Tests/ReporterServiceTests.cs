/*
 * Tests the reporter service against an in-process HubHost and tests ReportEngine directly.
 * NewRunData builds PDF run data whose Year parameter is bound to the CurrentYearNumber constant,
 * and NewFolder gives each test its own temporary folder. The first test starts the service's
 * clients and subscriber by reflection and waits for its subscription. It then queues a report on
 * the main server and polls its state until Completed or Failed. The other two tests call
 * ReportEngine.Start with a missing definition or an unknown format and expect false and no output
 * file.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Reporting.Engines;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Reporter.Tests
{
    public class ReporterServiceTests
    {
        /// <summary>
        /// A minimal definition with one Integer parameter, Year, and no data sources or data sets.
        /// </summary>
        private const string Rdl =
            "<Report xmlns=\"http://schemas.microsoft.com/sqlserver/reporting/2016/01/reportdefinition\">" +
            "<ReportParameters><ReportParameter Name=\"Year\"><DataType>Integer</DataType></ReportParameter></ReportParameters>" +
            "</Report>";

        private static ReportRunData NewRunData(string folder, string reportFile)
        {
            // The parameter JSON maps Year to the name of a constant rather than to a literal
            // value.
            var data = new ReportRunData(new ReportPageSettings(), reportFile, "{\"Year\":\"CurrentYearNumber\"}", "PDF", folder, "user@example.org");
            data.SetOutputFileName("report");
            return data;
        }

        private static string NewFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), "reporter-tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// The main server (034's report queue and event stream on loopback, as the web server maps
        /// them) posts GenerateReport; the reporter service builds the file and reports Completed.
        /// Registration is behind the licence, so the service's clients and subscription are started
        /// directly.
        /// </summary>
        [Fact]
        public async Task GenerateReportEventFromMainServerProducesTheReportFile()
        {
            // await using disposes the hub at the end of the test even when an assertion fails.
            await using var hub = await HubHost.StartAsync();
            var main = hub.MainServer;
            // Set before InitClients, so the clients are built against the hub's address.
            typeof(Program).GetProperty(nameof(Program.MainUrl)).SetValue(null, hub.Url);

            var reporter = new Services.ReporterService();
            var flags = BindingFlags.Instance | BindingFlags.NonPublic;
            typeof(Services.ReporterService).GetMethod("InitClients", flags).Invoke(reporter, null);
            typeof(Services.ReporterService).GetMethod("InitSubscriber", flags).Invoke(reporter, null);
            // Polls up to 100 times at 50 ms for the "TariscopeReporter" subscriber. There is no
            // assert here, so a missing subscription surfaces later as a state that never
            // completes.
            for (int i = 0; i < 100 && !main.SubscriberWritersMap.ContainsKey("TariscopeReporter"); i++)
                await Task.Delay(50);

            var folder = NewFolder();
            var rdl = Path.Combine(folder, "Calls.rdl");
            File.WriteAllText(rdl, Rdl);
            var data = NewRunData(folder, rdl);

            // The returned id is what GetReportsState is polled with below.
            string id = main.ReportQueue(data);

            ReportStateType state = ReportStateType.Queue;
            // Up to 200 polls at 50 ms, about ten seconds, stopping early at either final state.
            for (int i = 0; i < 200 && state != ReportStateType.Completed && state != ReportStateType.Failed; i++)
            {
                await Task.Delay(50);
                state = main.GetReportsState(id).State;
            }

            Assert.Equal(ReportStateType.Completed, state);
            // PDF files begin with the "%PDF" header, so the saved file must be a PDF.
            Assert.StartsWith("%PDF", File.ReadAllText(data.GetSavePath));

            // Stopped with a default token, meaning no cancellation.
            await reporter.StopAsync(default);
        }

        [Fact]
        public void EngineFailsWithoutWritingWhenTheReportFileIsMissing()
        {
            var folder = NewFolder();
            var data = NewRunData(folder, Path.Combine(folder, "missing.rdl"));

            // Start returns false when the definition file does not exist, and no output may be
            // written.
            Assert.False(new ReportEngine().Start(new ConstantManager(), data, string.Empty));
            Assert.False(File.Exists(data.GetSavePath));
        }

        [Fact]
        public void EngineRejectsAnUnknownOutputFormat()
        {
            var folder = NewFolder();
            var rdl = Path.Combine(folder, "Calls.rdl");
            File.WriteAllText(rdl, Rdl);
            var data = NewRunData(folder, rdl);
            // "XYZ" is not a known output format; the output name is set again after the format
            // changes.
            data.OutputFileFormat = "XYZ";
            data.SetOutputFileName("report");

            Assert.False(new ReportEngine().Start(new ConstantManager(), data, string.Empty));
            Assert.False(File.Exists(data.GetSavePath));
        }
    }
}
