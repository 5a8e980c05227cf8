/*
 * Runs the call screens of the web server through controllers that WebServer builds per action,
 * then checks what each returns: a rendered view or partial, a JSON body, or the SQL text and
 * name=value parameters WebServer records. Some tests first add an Identity user whose Id is the
 * signed-in principal's, so user lookups for the request find a row. The row helper and the
 * traffic chart manager are called directly, with no controller in between.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Primitives;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models.Chart;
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
        /// <summary>
        /// xUnit hands one fixture instance to every class of the "SqlServer" collection and runs
        /// that collection's tests one at a time.
        /// </summary>
        private readonly ServerStandIn standIn;
        public WebCallsJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task CallTracing_ReRatesTheCallForItsTable()
        {
            using var web = new WebServer(standIn, "admin");
            var tracing = web.Controller<CallTracingController>("TracingTable");

            // After rendering, only side effects are checked: the ViewBag flag and the query
            // recorded in web.Sql.
            web.Partial(tracing, await tracing.TracingTable(42), "TracingTable");

            // The stand-in holds no call 42, so the rating reads it and reports no success.
            Assert.Equal(false, tracing.ViewBag.IsSuccess);
            // Parameters are recorded as name=value strings, so "id=42" shows that the action's
            // argument reached the query.
            Assert.Contains(web.Sql, x => x.Text.Contains("FROM Calls WHERE ID=@id") && x.Parameters.Contains("id=42"));
        }

        [Fact]
        public void Observers_CreatingAProfile_WritesItsFile()
        {
            using var web = new WebServer(standIn, "admin");
            var observers = web.Controller<ObserversController>("Load");
            // Load runs on its own controller instance before Create, and a fresh instance is
            // fetched for each action the test calls.
            observers.Load(null);
            // A GUID in the name keeps profile files of separate runs apart; File.Delete in the
            // finally block does not throw if Create never wrote the file.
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

            // The partial must be ActiveCallsTable with an empty list as model, and
            // ab_mc_pbxdetails must have been sent with the single parameter id=0.
            var view = web.Partial(active, active.LoadActiveCalls("main"), "ActiveCallsTable");

            Assert.Empty(Assert.IsAssignableFrom<System.Collections.IList>(view.Model));
            Assert.Equal(new[] { "id=0" }, web.Sent("ab_mc_pbxdetails"));
        }

        [Fact]
        public async Task CallViews_OpenForAnAdminWhoHasNoAllowedDevicesStored()
        {
            using var web = new WebServer(standIn, "admin");
            var roles = web.Services.GetRequiredService<RoleManager<IdentityRole>>();
            // Roles stay in the shared database between tests, so the role is created only when it
            // is absent.
            if (!await roles.RoleExistsAsync("admin")) await roles.CreateAsync(new IdentityRole("admin"));
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "views@example.com", Email = "views@example.com" };
            Assert.True((await users.CreateAsync(user)).Succeeded);
            Assert.True((await users.AddToRoleAsync(user, "admin")).Succeeded);
            var views = web.Controller<TariscopeViewsController>();

            // No assertion follows: the test passes if Index runs and its view renders for an
            // admin whose AllowedDevices was never set.
            web.View(views, await views.Index(), "Index");
        }

        [Fact]
        public async Task CallsTransfer_UploadOfTwoFilesInOneRequest_KeepsBoth()
        {
            using var web = new WebServer(standIn, "admin");
            var transfer = web.Controller<CallsTransferController>();
            transfer.Index();
            var files = new FormFileCollection();
            foreach (string name in new[] { "a.cdr", "b.cdr" })
                files.Add(new FormFile(new MemoryStream(new byte[] { 1 }), 0, 1, "file", name));
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues>(), files);
            transfer = web.Controller<CallsTransferController>("Upload");

            Assert.Equal("{\"success\":true}", WebServer.Json(await transfer.Upload()));

            transfer = web.Controller<CallsTransferController>("GetFiles");
            var table = web.Partial(transfer, transfer.GetFiles(), "CDRFilesTable");
            // Sorting the names makes the order in which GetFiles lists the files irrelevant.
            Assert.Equal(new[] { "a.cdr", "b.cdr" }, ((List<QuataRo.Tariscope.WebAdministration.Models.CDRFileModel>)table.Model).Select(x => x.Name).OrderBy(x => x));
        }

        [Fact]
        public void CallViewRow_KeepsAPartyNameWithAnApostropheWhole()
        {
            string row = QuataRo.Tariscope.WebAdministration.Helpers.TariscopeViewHelper.GenerateRowBody(
                new List<string> { "ID", "CallingParty" }, new List<string> { "Int64", "String" }, new object[] { 5L, "O'Brien & Co" }, new List<string>());

            // The apostrophe becomes &#39; and the ampersand &amp; both inside the single-quoted
            // data-value attribute and in the cell text; a raw apostrophe would end the attribute
            // after O.
            Assert.Contains("data-value='O&#39;Brien &amp; Co'", row);
            Assert.Contains(">O&#39;Brien &amp; Co</td>", row);
        }

        [Fact]
        public async Task TrafficChart_OfTwoViews_HasOneTickPerPointFromTheMinutesStart()
        {
            using var web = new WebServer(standIn, "admin");
            var sources = new ChartDataSourceCollectorModel { Sources = { new ChartDataSourceModel { Name = "in" }, new ChartDataSourceModel { Name = "out" } } };

            // The given time is second 30 of its minute.
            var chart = await new TrafficCalcManager().GetDataForMinute(new DateTime(2024, 5, 6, 10, 15, 30), sources);

            // Tick keys are unique, and this sequence must match the views' data keys one for one,
            // so no two views share a key; two views at one second therefore give two ticks with
            // the same label.
            Assert.Equal(chart.Views.SelectMany(v => v.Data.Keys).OrderBy(k => k), chart.Ticks.Keys.OrderBy(k => k));
            // Although the time was at second 30, the first labels read 00, 00, 01, 01, so the
            // ticks count from the start of the minute.
            Assert.Equal(new[] { "00", "00", "01", "01" }, chart.Ticks.OrderBy(t => t.Key).Take(4).Select(t => t.Value));
        }
    }
}
