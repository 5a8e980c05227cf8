/*
 * Runs the device, device wizard, log and scheduled task screens through controllers that
 * WebServer builds per action, checking views, partials, redirects, JSON bodies and the procedures
 * and parameters WebServer records. Tests that need the signed-in user in Identity create a
 * TariscopeUser whose Id comes from the request principal. The device access test gives that user
 * AllowedDevices for device 3 only and calls actions on device 4. Log tests write a uniquely named
 * file under ObserversLogPath and delete it in finally, and the last test converts Job rows to
 * task models directly, with no WebServer.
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
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's devices page and device wizard, its logs page and its backup jobs, each
    /// through its controller as MVC makes it from the services Startup registers, against the
    /// SQL Server stand-in (which holds none of the product's tables or procedures).
    /// </summary>
    [Collection("SqlServer")]
    public class WebDevicesAndLogsJobsTests
    {
        private readonly ServerStandIn standIn;
        public WebDevicesAndLogsJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task Devices_TableOfTheOpenedNode_ReadsItsDevices()
        {
            using var web = new WebServer(standIn, "admin");
            // The table is read for the signed-in user, whom Identity keeps in the stand-in.
            var roles = web.Services.GetRequiredService<RoleManager<IdentityRole>>();
            // The role stays in the shared database between tests, so it is created only when it
            // is absent.
            if (!await roles.RoleExistsAsync("admin")) await roles.CreateAsync(new IdentityRole("admin"));
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "devices@example.com", Email = "devices@example.com" };
            Assert.True((await users.CreateAsync(user)).Succeeded);
            Assert.True((await users.AddToRoleAsync(user, "admin")).Succeeded);
            var devices = web.Controller<DevicesController>();
            // Index(7) opens node 7 first; Load is then given null, and the recorded nodeid=7
            // shows it used the node that Index kept.
            web.View(devices, devices.Index(7), "Index");
            devices = web.Controller<DevicesController>("Load");

            // The partial is named by its full view path, and its model must be an empty list of
            // PBX.
            var table = web.Partial(devices, await devices.Load(null), "~/Views/Devices/Tables/DevicesTable.cshtml");

            Assert.Empty(Assert.IsType<List<QuataRo.Tariscope.DAL.PBX>>(table.Model));
            Assert.Equal(new[] { "nodeid=7" }, web.Sent("ab_mc_pbxdetails"));
        }

        [Fact]
        public async Task Devices_AUserAllowedOneDevice_ChangesNoConfigurationOfAnother()
        {
            // No role is passed, so this user is no admin and only AllowedDevices decides access.
            using var web = new WebServer(standIn);
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            // Device 3 alone is allowed, and every action below names device 4.
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "device3@example.com", Email = "device3@example.com", AllowedDevices = "{\"3\":true}" };
            Assert.True((await users.CreateAsync(user)).Succeeded);
            var file = new MemoryStream(System.Text.Encoding.UTF8.GetBytes("<FileFormat />"));
            // This one form, holding an XML file and plain fields, stays on the request for every
            // call below.
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues> { ["model"] = "{}", ["fromenabled"] = "false", ["toenabled"] = "false", ["lenghtenabled"] = "false", ["save"] = "false", ["ismask"] = "false", ["name"] = "City", ["code"] = "8", ["replace"] = "", ["provider"] = "1", ["direction"] = "0" },
                new FormFileCollection { new FormFile(file, 0, file.Length, "config.xml", "config.xml") });

            var saved = await web.Controller<DevicesController>("SaveConfiguration").SaveConfiguration(4, "Avaya Definity");
            var uploaded = await web.Controller<DevicesController>("UploadConfig").UploadConfig(4);
            var changed = new[]
            {
                await web.Controller<DevicesController>("Save").Save(new PBX { ID = 4, NodeID = 7, Name = "PBX 4" }),
                await web.Controller<DevicesController>("DNPlansAdd").DNPlansAdd(4, 0, "Numbers", "100", "199"),
                await web.Controller<DevicesController>("DNPlansEdit").DNPlansEdit(1, 4, 0, "Numbers", "100", "199"),
                await web.Controller<DevicesController>("PrefixesAdd").PrefixesAdd(4),
                await web.Controller<DevicesController>("RestrictionClassesAddClass").RestrictionClassesAddClass(4, 1, "Local", "1"),
                await web.Controller<DevicesController>("RestrictionClassesEditClass").RestrictionClassesEditClass(4, 1, "Local", "1"),
                await web.Controller<DevicesController>("RestrictionClassesSetCategories").RestrictionClassesSetCategories(4, 1, "1,2"),
                await web.Controller<DevicesController>("RoutesGatewaysSearch").RoutesGatewaysSearch(4),
                await web.Controller<DevicesController>("RoutesGatewaysAddRoute").RoutesGatewaysAddRoute(4, 1, 1, 1, "", ""),
                await web.Controller<DevicesController>("RoutesGatewaysAddTrunk").RoutesGatewaysAddTrunk(1, 4, 1, 1, 1, "", ""),
                await web.Controller<DevicesController>("RoutesGatewaysAddGateway").RoutesGatewaysAddGateway(4, 1, 1, "10.0.0.1", "", ""),
            };

            // Denial here is a redirect to the AccessDenied action, unlike the 403 status of the
            // subscriber actions.
            Assert.All(changed.Concat(new[] { saved, uploaded }), x => Assert.Equal("AccessDenied", Assert.IsType<RedirectToActionResult>(x).ActionName));
            // The configuration procedure must never have been asked for, so the denial came
            // before any write.
            Assert.False(web.Asked("ab_mc_pbxsaveconfiguration"));
        }

        [Fact]
        public void DeviceWizard_WithNoNodes_StartsAtTheCompanyStep()
        {
            using var web = new WebServer(standIn, "admin");
            var wizard = web.Controller<DeviceWizardController>();
            // The wizard's Index view is rendered first on its own controller, then NextStep is
            // called on a new one.
            web.View(wizard, wizard.Index(), "Index");
            wizard = web.Controller<DeviceWizardController>("NextStep");

            // NextStep(-1) must answer with a redirect, not a view, and its target Step0 is the
            // company step.
            var step = Assert.IsType<RedirectToActionResult>(wizard.NextStep(-1));

            Assert.Equal("Step0", step.ActionName);
            // Sent checks that the node details procedure was issued on the way to Step0.
            web.Sent("ab_mc_nodedetails");
        }

        [Fact]
        public void Logs_ObserversLog_IsShownLineByLine()
        {
            using var web = new WebServer(standIn, "admin");
            // A GUID in the name keeps this log file apart from real logs and from other runs.
            string name = "web-test-" + Guid.NewGuid().ToString("N");
            string file = Path.Combine(TariscopeSettings.Logs.ObserversLogPath, name + ".log");
            // Two lines, the second with a double space, followed by a trailing newline.
            File.WriteAllText(file, "first line\nsecond  line\n");
            try
            {
                var logger = web.Controller<LoggerController>();
                // Index puts an ID for this log into ViewData; ReadLog is then called with that ID
                // and the same log type and name.
                var view = web.View(logger, logger.Index("Observer", name), "Index");
                logger = web.Controller<LoggerController>("ReadLog");

                string json = WebServer.Json(logger.ReadLog((string)view.ViewData["ID"], "Observer", name));

                // Each space becomes its own &nbsp;, so the double space gives two, and the
                // trailing newline adds no empty entry.
                Assert.Equal("{\"success\":true,\"data\":[\"first&nbsp;line\",\"second&nbsp;&nbsp;line\"]}", json);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void Logs_Clearing_LeavesOneLineOfWhenAndByWhom()
        {
            using var web = new WebServer(standIn, "admin");
            string name = "web-test-" + Guid.NewGuid().ToString("N");
            string file = Path.Combine(TariscopeSettings.Logs.ObserversLogPath, name + ".log");
            // The file holds one line before clearing, and afterwards only the clearing note may
            // remain.
            File.WriteAllText(file, "first line\n");
            try
            {
                var logger = web.Controller<LoggerController>("ClearLog");

                Assert.Equal("{\"success\":true}", WebServer.Json(logger.ClearLog("Observer", name)));

                // The pattern takes any time text but requires the signed-in user's name after the
                // bar and exactly one trailing newline.
                Assert.Matches(@"^Log cleared at .+ \| admin@example\.com\n$", File.ReadAllText(file));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void Backups_NewFullBackupTask_IsAddedToTheJobs()
        {
            using var web = new WebServer(standIn, "admin");
            // FilePath and FileMask each arrive as three values with only the middle one
            // non-empty, and FilterName as two empty values.
            web.HttpContext.Request.Form = new FormCollection(new Dictionary<string, StringValues>
            {
                ["FilterName"] = new[] { "", "" },
                ["FilePath"] = new[] { "", "/var/backups", "" },
                ["FileMask"] = new[] { "", "backup", "" }
            });
            var tasks = web.Controller<TariscopeTasksController>("AddTask");
            var model = new TariscopeTaskModel { Name = "Backup", ActionType = TaskActionEnum.FullBackup };

            // The stand-in has no job procedures, so the task stops where it is added.
            var e = Assert.Throws<InvalidOperationException>(() => tasks.AddTask(model));

            Assert.Contains("'ab_mc_jobadd'", e.Message);
            // The exception comes from the add, yet the model already holds the non-empty path and
            // mask, so the form values were copied in before the add and the empty entries were
            // passed over.
            Assert.Equal(("/var/backups", "backup"), (model.FilePath, model.FileMask));
        }

        [Fact]
        public void Tasks_ShowTheFileTypeWhereEachTaskKeepsIt()
        {
            // The synchronisation job keeps its file type in the file name, so ".csv" comes from
            // users.csv.
            var sync = new Job { Action = ActionTypeEnum.SynchronizeSubscribersAD, Filename = "users.csv" }.ToTariscopeTaskModel();
            // This report job's Filename has no extension, and its file type is taken from
            // FilterText instead.
            var report = new Job { Action = ActionTypeEnum.Report, Filename = "calls", FilterText = "PDF" }.ToTariscopeTaskModel();

            Assert.Equal((".csv", "PDF"), (sync.FileType, report.FileType));
        }
    }
}
