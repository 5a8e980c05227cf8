/*
 * Renders the statistics-view, reporting, task, dashboard, notification and tool Razor pages
 * through WebPages.Render, each with the model, ViewData and route values its markup needs, and
 * collects the returned markup per test. WebPages.Unreached then compares the pooled pages of a
 * test with a controller's actions and returns the ones no page reaches, so an empty result means
 * every action is linked. The names passed after the pages are actions the check leaves out for
 * that controller. The dashboard test also renders the notes widget on its own and looks for its
 * note in the output.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Dashboard.Widgets;
using QuataRo.Tariscope.WebAdministration.LDAP.Models;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The pages of the statistics views, reports, tasks, dashboard, notices and tools, rendered through
    /// the server's view engine, reach every action of their controllers.
    /// </summary>
    public class WebScreensStatisticsTests
    {
        /// <summary>
        /// The three view lists are given in ViewData, but only YourViews holds an entry, so the
        /// per-view links are rendered from that one row.
        /// </summary>
        [Fact]
        public async Task StatisticsViewPages_ReachTheirActions()
        {
            // One view model is shared by the list, the view index and the data table, so each of
            // those pages has a view to link to.
            var view = new ViewModel { Name = "Calls", OwnerName = "a@b.c", Group = "" };
            // ViewIndex and ViewsDataTable live in the TariscopeViews folder but are rendered with
            // the TariscopeViewData route, so links that name no controller resolve to
            // TariscopeViewData.
            var pages = new[]
            {
                await WebPages.Render("TariscopeViews", "~/Views/TariscopeViews/Index.cshtml", null, vd => { vd["YourViews"] = new List<ViewModel> { view }; vd["StandartViews"] = new List<ViewModel>(); vd["SharedViews"] = new List<ViewModel>(); }),
                await WebPages.Render("TariscopeViews", "~/Views/TariscopeViews/AddCallsView.cshtml", new EditCallsViewModel()),
                await WebPages.Render("TariscopeViews", "~/Views/TariscopeViews/AddServicesView.cshtml", new EditServicesViewModel()),
                await WebPages.Render("TariscopeViewData", "~/Views/TariscopeViews/ViewIndex.cshtml", view),
                await WebPages.Render("TariscopeViewData", "~/Views/TariscopeViews/ViewsDataTable.cshtml", new List<ViewModel> { view }),
                await WebPages.Render("TariscopeViewsDetails", "~/Views/TariscopeViewsDetails/Index.cshtml"),
                await WebPages.Render("ProviderViews", "~/Views/ProviderViews/View.cshtml", new ProviderDetalizationView(), vd => vd["Providers"] = new Dictionary<int, string> { [1] = "Provider" }),
            };
            // Only TariscopeViews' Index is left out here, so every other action of these four
            // controllers must appear somewhere in the seven pages.
            Assert.Empty(WebPages.Unreached("TariscopeViews", pages, "Index"));
            // Nothing is left out for the other three controllers, so their Index actions too must
            // be reached from these pages.
            Assert.Empty(WebPages.Unreached("TariscopeViewData", pages));
            Assert.Empty(WebPages.Unreached("TariscopeViewsDetails", pages));
            Assert.Empty(WebPages.Unreached("ProviderViews", pages));
        }

        [Fact]
        public async Task ReportAndTaskPages_ReachTheirActions()
        {
            // Each row model carries the names and file paths its table links are built from, so
            // the per-report and per-file links appear in the markup.
            var reports = new[]
            {
                await WebPages.Render("Reporting", "~/Views/Reporting/Index.cshtml", null, vd => vd["Groups"] = new List<string> { "Calls" }),
                await WebPages.Render("Reporting", "~/Views/Reporting/ReportsTable.cshtml", new List<LightReportModel> { new() { Name = "Calls", FileName = "Calls.rdl", FilePath = "Reports/Calls.rdl" } }),
                await WebPages.Render("Reporting", "~/Views/Reporting/SavedReportsTable.cshtml", new List<ReportHistoryItem> { new() { FileName = "a@b.c-Calls.pdf" } }),
                await WebPages.Render("Reporting", "~/Views/Reporting/ReportStartup.cshtml", new RdlReportInfo()),
                await WebPages.Render("Reporting", "~/Views/Reporting/ReportFrame.cshtml", new CompletedReportModel { IsSuccess = true, Name = "Calls", OutputFileName = "a@b.c-Calls.pdf" }),
            };
            // The report pages are checked only against Reporting, with Index and Show left out.
            Assert.Empty(WebPages.Unreached("Reporting", reports, "Index", "Show"));
            // The task pages go in their own array, so TariscopeTasks is checked only against its
            // two pages.
            var tasks = new[]
            {
                await WebPages.Render("TariscopeTasks", "~/Views/TariscopeTasks/TaskList.cshtml"),
                await WebPages.Render("TariscopeTasks", "~/Views/TariscopeTasks/TaskEdit.cshtml", new TariscopeTaskModel(), vd => { vd["Filters"] = new List<string>(); vd["CProfiles"] = new List<string>(); }),
            };
            Assert.Empty(WebPages.Unreached("TariscopeTasks", tasks, "List"));
        }

        [Fact]
        public async Task DashboardAndNotices_ReachTheirActions_AndTheNotesWidgetShowsItsNote()
        {
            // One notice serves both the single and the multiple watchdog pages; both also get ID
            // 7 through ViewData.
            var notice = new SilenceErrorNotification { PBXID = 3, Date = new System.DateTime(2026, 1, 5) };
            // The dashboard gets one widget whose UID "notes" is both in Widgets and in
            // WidgetsToAccess, with IsAdmin true, so the admin and widget links are part of the
            // page.
            var pages = new[]
            {
                await WebPages.Render("Dashboard", "~/Views/Dashboard/Index.cshtml", null, vd => { vd["Widgets"] = new Dictionary<string, string> { ["notes"] = "Notes" }; vd["WidgetsToAccess"] = new List<AccessWidgetModel> { new() { Name = "Notes", UID = "notes" } }; vd["IsAdmin"] = true; }),
                await WebPages.Render("Dashboard", "~/Views/Dashboard/WidgetsConfigs/NotesWidgetConfiguration.cshtml", new NotesWidgetConfiguration(), routeValues: new { ID = 5 }),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/HappyNewYear.cshtml"),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/DayModifiers.cshtml"),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/SuccessfullyUpdate.cshtml"),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/WatchdogSingle.cshtml", notice, vd => vd["ID"] = 7),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/WatchdogMultiple.cshtml", new List<SilenceErrorNotification> { notice }, vd => vd["ID"] = 7),
                await WebPages.Render("Home", "~/Views/Shared/Components/GlobalNotification/FraudAlert.cshtml", new Dictionary<int, string> { [8] = "alert" }),
            };
            // The full-screen board is one action with two routes; the page links the short one.
            Assert.Equal(new[] { "Fullscreen /Dashboard/Fullscreen" }, WebPages.Unreached("Dashboard", pages, "Index"));
            // The notice pages are rendered under the Home route but checked against
            // GlobalNotification, so the check passes only if their links name that controller.
            Assert.Empty(WebPages.Unreached("GlobalNotification", pages));

            // The note holds markup, and the Contains check looks for it as written, so the widget
            // must write it without HTML encoding.
            var notes = new NotesWidget { Configuration = new NotesWidgetConfiguration { Note = "<p>Call the auditor</p>" } };
            Assert.Contains("<p>Call the auditor</p>", await WebPages.Render("Dashboard", "~/Views/Dashboard/Widgets/NotesWidget.cshtml", notes));
        }

        [Fact]
        public async Task ToolPages_ReachTheirActions()
        {
            // Six tool pages are pooled, and eight controllers are checked against all of them,
            // among them controllers with no page of their own here.
            var pages = new[]
            {
                await WebPages.Render("SQLPanel", "~/Views/SQLPanel/Index.cshtml"),
                await WebPages.Render("Home", "~/Views/Home/Index.cshtml", new List<string>(), vd => vd["ValidToMessageType"] = 1),
                await WebPages.Render("NotificationsAndMailing", "~/Views/NotificationsAndMailing/Index.cshtml", new MailerConfiguration()),
                await WebPages.Render("ADSync", "~/Views/ADSync/Index.cshtml"),
                await WebPages.Render("ADSync", "~/Views/ADSync/ProfilesTables.cshtml", new List<string> { "Office" }),
                await WebPages.Render("ADSync", "~/Views/ADSync/Edit.cshtml", new LDAPModel("Office")),
            };
            Assert.Empty(WebPages.Unreached("SQLPanel", pages, "Index"));
            // TariscopeTempFolder, Settings and Culture have no page of their own in this list and
            // nothing is left out, so all of their actions must be linked from these six pages.
            Assert.Empty(WebPages.Unreached("TariscopeTempFolder", pages));
            Assert.Empty(WebPages.Unreached("NotificationsAndMailing", pages, "Index"));
            Assert.Empty(WebPages.Unreached("Settings", pages));
            Assert.Empty(WebPages.Unreached("Culture", pages));
            Assert.Empty(WebPages.Unreached("Home", pages, "Index", "News"));
            // ErrorsUnauthorized is reached from the same pages, except SQLConnectionError.
            Assert.Empty(WebPages.Unreached("ErrorsUnauthorized", pages, "SQLConnectionError"));
            Assert.Empty(WebPages.Unreached("ADSync", pages, "Index"));
        }
    }
}
