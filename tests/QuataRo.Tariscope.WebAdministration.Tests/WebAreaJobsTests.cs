using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.AspNetCore.Mvc.Filters;
using Microsoft.AspNetCore.Mvc.Infrastructure;
using Microsoft.Extensions.DependencyInjection;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Conrollers;
using QuataRo.Tariscope.WebAdministration.Controllers;
using QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The web server's user-facing jobs (personal area and payments; issues and work orders;
    /// reports; dashboard; AI and fraud pages), each through its controller as MVC makes it from
    /// the services Startup registers, against the SQL Server stand-in.
    /// </summary>
    [Collection("SqlServer")]
    public class WebAreaJobsTests
    {
        private readonly ServerStandIn standIn;
        public WebAreaJobsTests(ServerStandIn standIn) => this.standIn = standIn;

        [Fact]
        public async Task PersonalAreaPayment_PayPalOrder_IsReportedUnpaid()
        {
            using var web = new WebServer(standIn);
            web.HttpContext.Items["User"] = new Abonent { ID = 12 };
            var payments = web.Controller<PersonalAreaPaymentsController>("PayPalCreateOrder");

            var json = WebServer.Json(await payments.PayPalCreateOrder(25m));

            Assert.Equal("{\"IsSuccess\":false,\"OrderId\":null,\"ExceptionTitle\":\"" + Resources.Resource.Information + "\",\"ExceptionMessage\":\""
                + "Wrong status code: PaymentRequired\"}", json);
        }

        [Fact]
        public void PersonalAreaPhonebook_Entry_IsLookedUpInTheSubscribersOwnPhonebook()
        {
            using var web = new WebServer(standIn);
            web.HttpContext.Items["User"] = new Abonent { ID = 12 };

            web.Controller<PersonalAreaPhonebookController>("Get").Get(5);

            Assert.Equal(new[] { "userId=12", "id=5" }, web.Sql.Single(x => x.Text.Contains("FROM PhoneBook")).Parameters);
        }

        /// <summary>
        /// The list is the signed-in user's issues, read (with the active-only choice) by a stored
        /// procedure the stand-in lacks, so the list stops there.
        /// </summary>
        [Fact]
        public async Task Issues_List_AsksForTheSignedInUsersIssues()
        {
            using var web = new WebServer(standIn, "admin");
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "issues@example.com", Email = "issues@example.com" };
            Assert.True((await users.CreateAsync(user)).Succeeded);
            var issues = web.Controller<IssueController>("SearchIssues");

            var e = await Assert.ThrowsAsync<InvalidOperationException>(() => issues.SearchIssues("12"));

            Assert.Contains("'ab_mc_issueloadforuser'", e.Message);
            await users.DeleteAsync(user);
        }

        /// <summary>
        /// The attachment action runs the issue access check of the chat actions: for a manager who
        /// is no admin it asks for the issue's type manager (a procedure the stand-in lacks, so the
        /// request stops there) before the attachment is read.
        /// </summary>
        [Fact]
        public async Task Issues_Attachment_GoesThroughTheIssueAccessCheck()
        {
            using var web = new WebServer(standIn, "issuemanager");
            var users = web.Services.GetRequiredService<UserManager<TariscopeUser>>();
            var user = new TariscopeUser { Id = users.GetUserId(web.HttpContext.User), UserName = "manager@example.com", Email = "manager@example.com" };
            Assert.True((await users.CreateAsync(user)).Succeeded);
            var issues = web.Controller<IssueController>("GetAttachment");
            var action = web.Services.GetRequiredService<IActionDescriptorCollectionProvider>().ActionDescriptors.Items
                .OfType<ControllerActionDescriptor>().Single(a => a.ControllerName == "Issue" && a.ActionName == "GetAttachment");
            var access = (IAsyncActionFilter)action.FilterDescriptors.Select(f => f.Filter).OfType<ServiceFilterAttribute>()
                .Single(f => f.ServiceType == typeof(Filters.AccessIssue)).CreateInstance(web.Services);
            var context = new ActionExecutingContext(issues.ControllerContext, new List<IFilterMetadata>(), new Dictionary<string, object> { ["ID"] = 7, ["AttachmentID"] = 3 }, issues);

            var e = await Assert.ThrowsAsync<InvalidOperationException>(() => access.OnActionExecutionAsync(context, () => throw new Xunit.Sdk.XunitException("the attachment was read")));

            Assert.Contains("'ab_mc_issuedetails'", e.Message);
            await users.DeleteAsync(user);
        }

        [Fact]
        public void Issues_ActiveOnlyTurnedOff_StaysOffOnTheNextRequest()
        {
            using var web = new WebServer(standIn, "admin");
            web.Controller<IssueController>("SetActive").SetActive(false);
            string cookie = web.HttpContext.Response.Headers.SetCookie.Select(c => c.Split(';')[0]).Last(c => c.StartsWith("IssueStoreData_ActiveOnly"));

            using var next = new WebServer(standIn, "admin");
            next.HttpContext.Request.Headers.Cookie = cookie;
            var issues = next.Controller<IssueController>("YourIssues");
            var view = next.View(issues, issues.YourIssues(), "YourIssues");

            Assert.Equal("IssueStoreData_ActiveOnly=", cookie);
            Assert.Equal("", view.ViewData["ActiveOnly"]);
        }

        /// <summary>
        /// The chat and issue list downloads hand out the file that the session's own export wrote;
        /// another file of the temp folder is neither sent nor deleted.
        /// </summary>
        [Fact]
        public void IssueDownloads_LeaveATempFileThatNoExportOfTheSessionWrote()
        {
            using var web = new WebServer(standIn, "admin");
            web.HttpContext.Items["User"] = new Abonent { ID = 12 };
            string file = System.IO.Path.Combine(Managers.Managers.TempPathManager.GetTempPath(), "WebAreaJobs.xlsx");
            System.IO.File.WriteAllText(file, "kept");
            try
            {
                Assert.Null(web.Controller<PersonalAreaIssuesController>("DownloadExportChat").DownloadExportChat(file, "xlsx"));
                Assert.Null(web.Controller<IssueController>("DownloadExportChat").DownloadExportChat(file, "xlsx"));
                Assert.Null(web.Controller<IssueController>("DownloadExport").DownloadExport(file, "xlsx"));
                Assert.Equal("kept", System.IO.File.ReadAllText(file));
            }
            finally
            {
                System.IO.File.Delete(file);
            }
        }

        /// <summary>
        /// The export downloads of the other screens hand out, as the issue downloads do, only the
        /// file that the session's own export wrote; another file of the temp folder is neither
        /// sent nor deleted.
        /// </summary>
        [Fact]
        public void ExportDownloads_LeaveATempFileThatNoExportOfTheSessionWrote()
        {
            using var web = new WebServer(standIn, "admin");
            string file = System.IO.Path.Combine(Managers.Managers.TempPathManager.GetTempPath(), "WebAreaJobs.xlsx");
            System.IO.File.WriteAllText(file, "kept");
            try
            {
                Assert.Null(web.Controller<ObserversController>("DownloadExport").DownloadExport(file, "xlsx"));
                Assert.Null(web.Controller<TariscopeViewDataController>("DownloadExport").DownloadExport(file, "xlsx"));
                Assert.Null(web.Controller<DamagedDaysController>("DownloadExport").DownloadExport(file, "xlsx"));
                Assert.Null(web.Controller<SQLPanelController>("DownloadExport").DownloadExport(file));
                Assert.Equal("kept", System.IO.File.ReadAllText(file));
            }
            finally
            {
                System.IO.File.Delete(file);
            }
        }

        /// <summary>
        /// A new issue takes as attachment only the file that the session uploaded; the path of
        /// another temp file is dropped before the issue is added (by a procedure the stand-in
        /// lacks, so the request stops there).
        /// </summary>
        [Fact]
        public void PersonalAreaIssues_NewIssue_TakesNoTempFileThatTheSessionDidNotUpload()
        {
            using var web = new WebServer(standIn);
            web.HttpContext.Items["User"] = new Abonent { ID = 12 };
            var model = new IssuesCreateModel { AttachmentPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "WebAreaJobs.txt"), Message = "Line", IssueTypeID = 3 };

            var e = Assert.Throws<InvalidOperationException>(() => web.Controller<PersonalAreaIssuesController>("Create").Create(model));

            Assert.Contains("'ab_mc_issueadd'", e.Message);
            Assert.Null(model.AttachmentPath);
        }

        [Fact]
        public void Reports_PageFormat_ComesFromTheSavedSettings()
        {
            using var web = new WebServer(standIn, "admin");
            var reporting = web.Controller<ReportingController>("GetPageFormat");

            Assert.Equal("{\"success\":true,\"ori\":\"0\",\"ml\":\"25\",\"mr\":\"25\",\"mt\":\"25\",\"mb\":\"25\",\"fr\":\"4\"}", WebServer.Json(reporting.GetPageFormat()));
        }

        [Fact]
        public void Dashboard_OffersTheAdminEveryWidget()
        {
            using var web = new WebServer(standIn, "admin");
            var dashboard = web.Controller<DashboardController>();

            var view = web.View(dashboard, dashboard.Index(), "Index");

            Assert.Equal(true, view.ViewData["IsAdmin"]);
            var widgets = Assert.IsAssignableFrom<System.Collections.IDictionary>(view.ViewData["Widgets"]);
            Assert.Equal(21, widgets.Count);
            Assert.Equal("Work orders", widgets["{EAAFC1B0-F79A-47ED-B1E3-745CB56F0CAE}"]);
        }

        [Fact]
        public void Fraud_SettingsPage_ShowsTheFraudProfile()
        {
            using var web = new WebServer(standIn, "admin");
            var fraud = web.Controller<FraudController>("Settings");

            var view = web.View(fraud, fraud.Settings(), "Settings");

            var profile = Assert.IsType<QuataRo.Fraud.Models.FraudProfile>(view.Model);
            Assert.Equal(34523, profile.TCPPort);
            Assert.Equal(true, view.ViewData["Editable"]);
        }

        [Fact]
        public void AIGroups_TableShownTwice_EachShowingGivesItsConnectionBack()
        {
            using var web = new WebServer(standIn, "admin");
            var grouping = web.Controller<AIGroupingController>("GroupsTable");
            string connection = Settings.TariscopeSettings.Connection.ConnectionString;
            // One pooled connection only, so a connection kept open stops the next showing.
            Settings.TariscopeSettings.Connection.ConnectionString = standIn.ConnectionString + ";Max Pool Size=1;Connect Timeout=3;Application Name=" + Guid.NewGuid();
            try
            {
                web.Partial(grouping, grouping.GroupsTable(), "GroupsTable");
                Assert.Empty(Assert.IsType<List<AI.Engine.DAL.SmartGroup>>(((PartialViewResult)grouping.GroupsTable()).Model));
            }
            finally
            {
                Settings.TariscopeSettings.Connection.ConnectionString = connection;
            }
        }
    }
}
