using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's call jobs (call views and re-rating; observers; active and last calls), each through its controller as MVC makes it from the
    /// services Startup registers, against the SQL Server stand-in.
    /// </summary>
    [Collection("SqlServer")]
    public class WebCallsJobsTests
    {
        private readonly ServerStandIn standIn;
        public WebCallsJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task CallTracing_ReRatesTheCallForItsTable()
        {
            using var web = new WebServer(standIn, "admin");
            var tracing = web.Controller<CallTracingController>("TracingTable");

            web.Partial(tracing, await tracing.TracingTable(42), "TracingTable");

            // The stand-in holds no call 42, so the rating reads it and reports no success.
            Assert.Equal(false, tracing.ViewBag.IsSuccess);
            Assert.Contains(web.Sql, x => x.Text.Contains("FROM Calls WHERE ID=@id") && x.Parameters.Contains("id=42"));
        }

        [Fact]
        public void Observers_CreatingAProfile_WritesItsFile()
        {
            using var web = new WebServer(standIn, "admin");
            var observers = web.Controller<ObserversController>("Load");
            observers.Load(null);
            string name = "web-test-" + Guid.NewGuid().ToString("N");
            string file = Path.Combine(TariscopeSettings.Configurations.ObserversConfigPath, name + ".json");
            try
            {
                observers = web.Controller<ObserversController>("Create");

                Assert.Equal("{\"success\":true}", WebServer.Json(observers.Create(name)));
                Assert.True(File.Exists(file));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ActiveCalls_LoadsTheProfilesDeviceCallsIntoTheTable()
        {
            using var web = new WebServer(standIn, "admin");
            var active = web.Controller<ObserversActiveCallsController>("LoadActiveCalls");

            var view = web.Partial(active, active.LoadActiveCalls("main"), "ActiveCallsTable");

            Assert.Empty(Assert.IsAssignableFrom<System.Collections.IList>(view.Model));
            Assert.Equal(new[] { "id=0" }, web.Sent("ab_mc_pbxdetails"));
        }
    }
}
