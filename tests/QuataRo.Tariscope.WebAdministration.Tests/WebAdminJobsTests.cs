/*
 * Runs the web server's administration pages through their controllers, with each test on a fresh
 * WebServer signed in as "admin" over the shared ServerStandIn fixture. Results are checked as
 * views, JSON text, files on disk, or the SQL commands the tests read from web.Sql. Tests that
 * create profiles, observer scripts or export files delete them again in finally blocks, so later
 * runs find the folders as before. The two background-worker tests reach the hosted service's
 * private static Workers list and its private DoWork by reflection. Because that list is static,
 * it is shared by every instance of the service.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Primitives;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.License.Models;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's administration jobs (licence, SQL panel, directory sync,
    /// hotel systems, 3CX, tax service, imports and exports), each through its controller as MVC
    /// makes it from the services Startup registers.
    /// </summary>
    [Collection("SqlServer")]
    public class WebAdminJobsTests
    {
        /// <summary>
        /// Only the fixture is kept, because each test builds and disposes its own WebServer.
        /// </summary>
        private readonly ServerStandIn standIn;
        public WebAdminJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task Licence_WithNoKey_GatedPagesGoToTheBadKeyPage()
        {
            using var web = new WebServer(standIn, "admin");
            var subscribers = web.Controller<SubscribersController>();
            // The licence gate is the TypeFilterAttribute on BaseManagementController. It is built
            // through the server's services, as MVC would build it, and run against the context of
            // a subscribers page.
            var gate = (IAsyncAuthorizationFilter)typeof(BaseManagementController).GetCustomAttribute<TypeFilterAttribute>().CreateInstance(web.Services);
            var context = new AuthorizationFilterContext(subscribers.ControllerContext, new List<IFilterMetadata>());

            await gate.OnAuthorizationAsync(context);

            // With no key, the gate sets a redirect to the bad-key page as the context's result
            // instead of letting the action run.
            Assert.Equal("http://localhost/License/BadKey", Assert.IsType<RedirectResult>(context.Result).Url);
            var licence = web.Controller<LicenseController>("BadKey");
            web.View(licence, licence.BadKey(), "BadKey");
            licence = web.Controller<LicenseController>("CurrentKey");
            // CurrentKey still renders, reporting the key as invalid and giving the bad-key text
            // as its validity message.
            var info = Assert.IsType<TariscopeInfo>(web.View(licence, await licence.CurrentKey(), "CurrentKey").Model);
            Assert.False(info.IsValid);
            Assert.Equal(Resources.Resource.BadKey, info.ValidToMessage);
        }
    
        [Fact]
        public async Task SqlPanel_RunsEachQueryOfTheScript()
        {
            using var web = new WebServer(standIn, "admin");
            // The "sql" form field holds the script, and GO on a line of its own splits it into
            // separate commands.
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues> { ["sql"] = "SELECT 1\nGO\nSELECT name FROM sys.tables" });
            var panel = web.Controller<SQLPanelController>("Run");

            var json = WebServer.Json(await panel.Run());

            // The reply holds the panel's result as a JSON string inside the outer object, so its
            // quotes are escaped twice. Neither query produces messages or tables here.
            Assert.Equal("{\"Succeed\":true,\"result\":\"{\\\"Messages\\\":[],\\\"HTMLTables\\\":[],\\\"IsCanceledByUser\\\":false}\"}", json);
            // Each piece between GO separators is sent as one command, in script order.
            Assert.Equal(new[] { "SELECT 1", "SELECT name FROM sys.tables" }, web.Sql.Select(x => x.Text.Trim()));
        }

        [Fact]
        public async Task SqlPanel_RunsTheStatementAfterALineComment()
        {
            using var web = new WebServer(standIn, "admin");
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues> { ["sql"] = "-- the count\nSELECT 1\nGO\nSELECT 2" });
            var panel = web.Controller<SQLPanelController>("Run");

            await panel.Run();

            // A leading line comment is sent together with the statement under it, rather than
            // dropped or sent alone.
            Assert.Equal(new[] { "-- the count\nSELECT 1", "SELECT 2" }, web.Sql.Select(x => x.Text.Trim()));
        }

        [Fact]
        public void Integration3CX_SettingsPage_ShowsTheStoredSettings()
        {
            using var web = new WebServer(standIn, "admin");
            var tcx = web.Controller<Integration3CXController>("TSettingsCX");

            // The settings page renders the 3CX settings view under Integrations, and its model
            // carries the stored host, port and database name.
            var view = web.View(tcx, tcx.TSettingsCX(), "~/Views/Integrations/List/Additional/TCXSettings.cshtml");

            var settings = Assert.IsType<TCX.Integration.Models.Settings>(view.Model);
            Assert.Equal(("localhost", 21, "database_single"), (settings.Host, settings.Port, settings.DatabaseName));
        }

        [Fact]
        public void TCXWorkers_ReloadedDuringARun_TheRunEndsWithoutErrorAndSkipsTheDisposedWorkers()
        {
            var service = new HostedServices.TCXBackgroundWorkersHostedService();
            // Workers is a private static list, so workers added here are seen by every instance
            // of the service, including the one whose DoWork runs below.
            var workers = (List<TCX.Interfaces.IBackgroundWorker>)typeof(HostedServices.TCXBackgroundWorkersHostedService).GetField("Workers", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var second = new Worker();
            // The first worker calls LoadWorkers in the middle of a run, reloading the list while
            // DoWork is still walking through it. The second worker stands for one that the reload
            // has disposed.
            workers.Add(new Worker { Work = HostedServices.TCXBackgroundWorkersHostedService.LoadWorkers });
            workers.Add(second);
            var errors = new List<string>();
            // Only entries at Error or below in the order of LogLevels are collected, so ordinary
            // logging does not fail the test.
            Logger.EventAddedHandler onEvent = (level, text) => { if (level <= LogLevels.Error) errors.Add(text); };
            Logger.Instance.EventAdded += onEvent;
            try
            {
                // DoWork takes one argument, which is given as null here.
                typeof(HostedServices.TCXBackgroundWorkersHostedService).GetMethod("DoWork", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(service, new object[] { null });
            }
            finally
            {
                // The handler is removed in finally because Logger.Instance is shared and would
                // otherwise keep collecting entries during later tests.
                Logger.Instance.EventAdded -= onEvent;
            }

            Assert.Empty(errors);
            // Once the list has been reloaded, the run ends without reaching the second worker.
            Assert.False(second.Ran);
        }

        [Fact]
        public void TCXWorkers_TickDuringARun_IsSkipped()
        {
            var service = new HostedServices.TCXBackgroundWorkersHostedService();
            var workers = (List<TCX.Interfaces.IBackgroundWorker>)typeof(HostedServices.TCXBackgroundWorkersHostedService).GetField("Workers", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var doWork = typeof(HostedServices.TCXBackgroundWorkersHostedService).GetMethod("DoWork", BindingFlags.NonPublic | BindingFlags.Instance);
            var runs = 0;
            // On its first run the worker calls DoWork again, as a tick arriving while a run is
            // still in progress would. That nested call must return without running the workers a
            // second time.
            workers.Add(new Worker { Work = () => { if (++runs == 1) doWork.Invoke(service, new object[] { null }); } });

            doWork.Invoke(service, new object[] { null });

            // A single run shows the nested DoWork skipped the workers instead of running them
            // again.
            Assert.Equal(1, runs);
        }

        /// <summary>
        /// A minimal IBackgroundWorker: its DoWork records that it ran, calls the Work hook
        /// synchronously, and then returns a completed task.
        /// </summary>
        private sealed class Worker : TCX.Interfaces.IBackgroundWorker
        {
            public Action Work = () => { };
            public bool Ran;
            public TCX.TCXConnection Connection { get; set; }
            public int DeviceID { get; set; }
            public Task<int> DoWork() { Ran = true; Work(); return Task.FromResult(0); }
            public string GetLogInformation(int i) => null;
            public void Dispose() { }
        }

        [Fact]
        public void TaxService_Page_PreparesItsExemptionTables()
        {
            using var web = new WebServer(standIn, "admin");
            var sureTax = web.Controller<Controllers.Integrations.SureTaxController>("SureTax");

            // The stand-in has no service list procedure, so the page stops after its own tables.
            var e = Assert.Throws<InvalidOperationException>(() => sureTax.SureTax());

            Assert.Contains("'ab_mc_servicelist'", e.Message);
            // Each exemption table is created only when OBJECT_ID finds none, with the table name
            // passed as the first parameter in the form "name=<table>".
            foreach (string table in new[] { "SureTaxExemptions", "SureTaxExemptionsLink", "SureTaxServices", "SureTaxLink", "SureTaxCredentials" })
                Assert.Contains(web.Sql, x => x.Text == "IF OBJECT_ID(@name, 'U') IS NULL EXEC(@create)" && x.Parameters[0] == "name=" + table);
            // The page also reads the stored credentials, which is checked by the exact query
            // text.
            web.Sent("SELECT BUnit, Client, Validation, Hlink FROM dbo.SureTaxCredentials");
        }

        [Fact]
        public void DirectorySync_ProfilesList_ShowsTheSavedProfilesThatMatchTheSearch()
        {
            string[] names = { "WebAdminJobs North", "WebAdminJobs South" };
            // Profiles are saved as files in the configuration folder, which is created first in
            // case it is absent.
            Directory.CreateDirectory(Syncronization.SyncronizeConfiguration.ConfigurationFolder);
            foreach (string name in names)
                new Syncronization.SyncronizeConfiguration().SaveProfile(name);
            try
            {
                using var web = new WebServer(standIn, "admin");
                var ad = web.Controller<ADSyncController>("GetProfiles");

                // The search "jobs SOUTH" matches only the second name, which shows that matching
                // ignores case and accepts part of a name.
                var view = web.Partial(ad, ad.GetProfiles("jobs SOUTH"), "ProfilesTables");

                Assert.Equal(new[] { "WebAdminJobs South" }, view.Model);
            }
            finally
            {
                // The profile files are removed even when an assertion fails, so a later run does
                // not find them in the list.
                foreach (string name in names)
                    File.Delete(Syncronization.SyncronizeConfiguration.GetProfilePath(name));
            }
        }

        [Fact]
        public void DirectorySync_OneAdminEditingAProfile_LeavesAnotherAdminCreatingOne()
        {
            Directory.CreateDirectory(Syncronization.SyncronizeConfiguration.ConfigurationFolder);
            new Syncronization.SyncronizeConfiguration().SaveProfile("WebAdminJobs Edited");
            try
            {
                using var editor = new WebServer(standIn, "admin");
                var edit = editor.Controller<ADSyncController>("Edit");
                // The first admin opens the saved profile for editing on its own WebServer.
                edit.Edit("WebAdminJobs Edited");
                using var creator = new WebServer(standIn, "admin");
                // The second WebServer is given a different signed-in name, so the two admins can
                // be told apart by user name.
                creator.HttpContext.User = new System.Security.Claims.ClaimsPrincipal(new System.Security.Claims.ClaimsIdentity(
                    new[] { new System.Security.Claims.Claim(System.Security.Claims.ClaimTypes.Name, "creator@example.com") }, "Identity.Application"));
                var departments = creator.Controller<ADSyncController>("GetDepartment");

                departments.GetDepartment();

                // The creator's department page is not in editing mode and points at no department
                // (-1), which shows the first admin's edit did not carry over to it.
                Assert.False((bool)departments.ViewBag.Editing);
                Assert.Equal(-1, (int)departments.ViewBag.DepartmentID);
            }
            finally
            {
                File.Delete(Syncronization.SyncronizeConfiguration.GetProfilePath("WebAdminJobs Edited"));
            }
        }

        [Fact]
        public async Task ObserversExport_WritesTheListAsCsvForDownload()
        {
            using var web = new WebServer(standIn, "admin");
            // Load fills the observers grid before Export runs, on a separate controller of the
            // same WebServer, as the page shows the list before it is exported.
            web.Controller<ObserversController>("Load").Load(null);
            var observers = web.Controller<ObserversController>("Export");

            var json = Newtonsoft.Json.Linq.JObject.Parse(WebServer.Json(await observers.Export("csv")));
            // The path from the export reply is handed to DownloadExport, which returns the file's
            // bytes for download.
            var file = Assert.IsType<FileContentResult>(web.Controller<ObserversController>("DownloadExport").DownloadExport((string)json["pathtofile"], "csv"));

            Assert.True((bool)json["success"]);
            // The CSV starts with a UTF-8 byte order mark, followed by the translated column
            // headers separated by semicolons.
            Assert.StartsWith("\uFEFF" + Resources.Resource.ProfileName + ";" + Resources.Resource.ServiceStatus + ";", System.Text.Encoding.UTF8.GetString(file.FileContents));
            Assert.Matches(@"^Export_observers_\d+\.csv$", file.FileDownloadName);
            // Downloading the export removes its temporary file.
            Assert.False(File.Exists((string)json["pathtofile"]));
        }

        [Fact]
        public void ObserverScript_IsSavedInTheScriptsFolder_AndNowhereElse()
        {
            // Both files have the same name and differ only in folder, so the test shows that the
            // folder decides whether saving is allowed.
            string script = Path.Combine(Settings.TariscopeSettings.Paths.ObserverScripts, "WebAdminJobs.cs");
            string other = Path.Combine(Path.GetTempPath(), "WebAdminJobs.cs");
            Directory.CreateDirectory(Settings.TariscopeSettings.Paths.ObserverScripts);
            File.WriteAllText(other, "// kept");
            try
            {
                using var web = new WebServer(standIn, "admin");
                var observers = web.Controller<ObserversController>("SaveScript");

                Assert.Equal("{\"success\":true}", WebServer.Json(observers.SaveScript(script, "// saved")));
                // Saving outside the scripts folder answers success false and leaves that file's
                // content unchanged.
                Assert.Equal("{\"success\":false}", WebServer.Json(observers.SaveScript(other, "// saved")));
                Assert.Equal("// saved", File.ReadAllText(script));
                Assert.Equal("// kept", File.ReadAllText(other));
            }
            finally
            {
                File.Delete(script);
                File.Delete(other);
            }
        }

        [Fact]
        public void ObserverScriptEditor_OpensAScriptOfTheScriptsFolder_AndNoOtherFile()
        {
            string script = Path.Combine(Settings.TariscopeSettings.Paths.ObserverScripts, "WebAdminJobsEditor.cs");
            string other = Path.Combine(Path.GetTempPath(), "WebAdminJobsEditor.cs");
            Directory.CreateDirectory(Settings.TariscopeSettings.Paths.ObserverScripts);
            File.WriteAllText(script, "// script");
            File.WriteAllText(other, "// other");
            try
            {
                using var web = new WebServer(standIn, "admin");
                var observers = web.Controller<ObserversController>("GetEditor");

                // A script in the scripts folder comes back as its text in a partial view, while a
                // file of the same name elsewhere is answered with 404.
                Assert.Equal("// script", Assert.IsType<PartialViewResult>(observers.GetEditor(script)).Model);
                Assert.Equal(404, Assert.IsType<StatusCodeResult>(observers.GetEditor(other)).StatusCode);
            }
            finally
            {
                File.Delete(script);
                File.Delete(other);
            }
        }
    }
}
