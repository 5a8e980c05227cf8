/*
 * Renders the device, node, wizard, observer, log, tracing, call transfer, import and traffic
 * views through WebPages.Render with one-row models and the view data each view is handed. It adds
 * a few web-root scripts as raw text and passes all of it to WebPages.Unreached for each
 * controller. Within a test every text of the list is scanned for every controller, so a URL on
 * any page counts toward any controller checked against that list. Actions named in an Unreached
 * call are left out of the check, and any other action whose route no URL matches fails the
 * assertion.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The pages of devices, nodes, the device wizard, observers, logs, call tracing, calls transfer
    /// and import and traffic calculation, rendered through the server's view engine, reach every
    /// action of their controllers (the main pages themselves are opened from the nav bar).
    /// </summary>
    public class WebScreensDevicesAndObserversTests
    {
        /// <summary>
        /// The device, node and wizard views share one list, and each table view gets a single-row
        /// model so whatever it writes per row is rendered once and scanned.
        /// </summary>
        [Fact]
        public async Task DevicesNodesAndWizard_PagesReachTheirActions()
        {
            // One entry, handed under "Types" to the DN plans page and to each of the eight wizard
            // steps.
            var types = new Dictionary<int, string> { [0] = "Phone numbers" };
            // One entry, handed under "Providers" to the prefix page, its table and the routes and
            // gateways page.
            var providers = new Dictionary<int, string> { [1] = "Provider" };
            // A List rather than an array because the wizard steps are appended below. The last
            // item is script text, not a rendered view. Unreached's pattern also finds quoted
            // literals starting with "/", so URLs built in wizard.js count the same as links in
            // markup.
            var pages = new List<string>
            {
                await WebPages.Render("Devices", "~/Views/Devices/Index.cshtml"),
                await WebPages.Render("Devices", "~/Views/Devices/Tables/DevicesTable.cshtml", new List<PBX> { new PBX { ID = 1 } }),
                await WebPages.Render("Devices", "~/Views/Devices/EditDevice.cshtml", new PBX { ID = 1, Name = "PBX", PBXType = "Parser" }, vd => vd["DeviceID"] = 1),
                await WebPages.Render("Devices", "~/Views/Devices/DNPlans.cshtml", null, vd => { vd["DeviceID"] = 1; vd["Types"] = types; }),
                await WebPages.Render("Devices", "~/Views/Devices/Tables/DNPlansTable.cshtml", new List<DNRange> { new DNRange { ID = 2, PBXID = 1 } }),
                await WebPages.Render("Devices", "~/Views/Devices/Prefixes.cshtml", null, vd => { vd["DeviceID"] = 1; vd["Providers"] = providers; }),
                await WebPages.Render("Devices", "~/Views/Devices/Tables/PrefixesTable.cshtml", new List<Prefix> { new Prefix { ID = 3 } }, vd => vd["Providers"] = providers),
                await WebPages.Render("Devices", "~/Views/Devices/RestrictionClasses.cshtml", null, vd => vd["DeviceID"] = 1),
                await WebPages.Render("Devices", "~/Views/Devices/Tables/RestrictionClassesTable.cshtml",
                    new List<RestrictionClassesModel> { new RestrictionClassesModel { ID = 4, Elements = new List<RestrictionClassesElementModel> { new RestrictionClassesElementModel { ID = 5 } } } },
                    routeValues: new { ID = 1 }),
                await WebPages.Render("Devices", "~/Views/Devices/RoutesGateways.cshtml", null, vd => { vd["DeviceID"] = 1; vd["Providers"] = providers; }),
                await WebPages.Render("CommunicationNodes", "~/Views/CommunicationNodes/Index.cshtml"),
                await WebPages.Render("CommunicationNodes", "~/Views/CommunicationNodes/NodesTable.cshtml", new List<Node> { new Node { ID = 6 } }),
                await WebPages.Render("DeviceWizard", "~/Views/DeviceWizard/Index.cshtml"),
                await WebPages.Render("DeviceWizard", "~/Views/DeviceWizard/Summary.cshtml"),
                WebPages.WebRoot("js/Devices/wizard.js")
            };
            // Steps 0 to 7 inclusive, eight views Step_0.cshtml to Step_7.cshtml. If one is
            // missing, Render's own assertion fails the test before any route is checked.
            for (int step = 0; step <= 7; step++)
                pages.Add(await WebPages.Render("DeviceWizard", $"~/Views/DeviceWizard/Steps/Step_{step}.cshtml", null, vd => vd["Types"] = types));

            // The 3CX configuration view (compiled) tests its connection and imports its subscribers;
            // the edit form posts to Save by the server's conventional route, which the pages here are not given.
            Assert.Empty(WebPages.Unreached("Devices", pages, "Test3CXConnection", "ImportAbonentsFromTCX", "Save"));
            // Only Index is excepted here, so every other node action must match a URL in some
            // text of the list, the device and wizard pages included.
            Assert.Empty(WebPages.Unreached("CommunicationNodes", pages, "Index"));
            // The steps are opened through /Wizard/{n}, which redirects to them.
            Assert.Empty(WebPages.Unreached("DeviceWizard", pages, "Index", "Step0", "Step1", "Step2", "Step3", "Step4", "Step5", "Step6", "Step7", "Summary"));
        }

        /// <summary>
        /// LastCalls is rendered twice, with ID -1 and with ID 1, and both outputs are scanned, so
        /// a URL the view writes for only one of these values still counts.
        /// </summary>
        [Fact]
        public async Task ObserversLogsAndTracing_PagesReachTheirActions()
        {
            // Edit and Scripts also get action and ProfileName route values. Render copies them
            // into RouteData with controller set from its first argument, so URL generation in
            // those views has them as current route values.
            var pages = new[]
            {
                await WebPages.Render("Observers", "~/Views/Observers/Index.cshtml"),
                await WebPages.Render("Observers", "~/Views/Observers/ObserversTable.cshtml", new List<ObserverServerItem> { new ObserverServerItem { ProfileName = "Observer1", EquipmentId = 1 } }),
                await WebPages.Render("Observers", "~/Views/Observers/DevicesTable.cshtml",
                    new List<AllowedNodeModel> { new AllowedNodeModel { ID = 1, AllowedDevices = new List<AllowedDeviceModel> { new AllowedDeviceModel { ID = 2 } } } }),
                await WebPages.Render("Observers", "~/Views/Observers/Edit.cshtml", new ObserverConfigModel { DataSourceType = "Source" }, vd => vd["ProfileName"] = "Observer1",
                    new { action = "Edit", ProfileName = "Observer1" }),
                await WebPages.Render("Observers", "~/Views/Observers/Scripts.cshtml", new object(), vd => vd["ProfileName"] = "Observer1",
                    new { action = "Scripts", ProfileName = "Observer1" }),
                await WebPages.Render("ObserversActiveCalls", "~/Views/ObserversActiveCalls/ActiveCalls.cshtml", null, vd => vd["ProfileName"] = "Observer1"),
                await WebPages.Render("ObserversLastCalls", "~/Views/ObserversLastCalls/LastCalls.cshtml", null, vd => { vd["ProfileName"] = "Observer1"; vd["ID"] = -1; }),
                await WebPages.Render("ObserversLastCalls", "~/Views/ObserversLastCalls/LastCalls.cshtml", null, vd => { vd["ProfileName"] = "Observer1"; vd["ID"] = 1; }),
                await WebPages.Render("Logger", "~/Views/Logger/Index.cshtml", null, vd => { vd["ID"] = "1"; vd["Type"] = "Observer"; vd["Name"] = "Observer1"; }),
                await WebPages.Render("CallTracing", "~/Views/CallTracing/Index.cshtml", null, vd => vd["ID"] = 7L),
                await WebPages.Render("ObserversLastCdr", "~/Views/ObserversLastCdr/LastCDR.cshtml", null, vd => vd["Name"] = "Observer1"),
                WebPages.WebRoot("js/Observers/lastcdr.js")
            };

            // Observers is opened from the nav bar; the configuration forms post CompileConfiguration.
            Assert.Empty(WebPages.Unreached("Observers", pages, "Index", "CompileConfiguration"));
            // No actions are excepted for this controller or the four below, so each of their
            // actions must match a URL in these twelve texts. Unreached also asserts that the
            // controller name has at least one action.
            Assert.Empty(WebPages.Unreached("ObserversActiveCalls", pages));
            Assert.Empty(WebPages.Unreached("ObserversLastCalls", pages));
            Assert.Empty(WebPages.Unreached("ObserversLastCdr", pages));
            Assert.Empty(WebPages.Unreached("Logger", pages));
            Assert.Empty(WebPages.Unreached("CallTracing", pages));
        }

        /// <summary>
        /// Only rendered views are scanned in this test, and no web-root script, so each URL must
        /// appear in a view's output.
        /// </summary>
        [Fact]
        public async Task CallsTransferImportAndTraffic_PagesReachTheirActions()
        {
            // One file row, reused as the model of both the transfer and the import file tables.
            var files = new List<CDRFileModel> { new CDRFileModel { Name = "calls.txt" } };
            // Both DevicesTable views get the same model: one node holding one device.
            var pages = new[]
            {
                await WebPages.Render("CallsTransfer", "~/Views/CallsTransfer/Index.cshtml"),
                await WebPages.Render("CallsTransfer", "~/Views/CallsTransfer/CDRFilesTable.cshtml", files),
                await WebPages.Render("CallsTransfer", "~/Views/CallsTransfer/DevicesTable.cshtml",
                    new List<AllowedNodeModel> { new AllowedNodeModel { ID = 1, AllowedDevices = new List<AllowedDeviceModel> { new AllowedDeviceModel { ID = 2 } } } }),
                await WebPages.Render("ImportCalls", "~/Views/ImportCalls/Index.cshtml"),
                await WebPages.Render("ImportCalls", "~/Views/ImportCalls/ImportFilesTable.cshtml", files),
                await WebPages.Render("ImportCalls", "~/Views/ImportCalls/DevicesTable.cshtml",
                    new List<AllowedNodeModel> { new AllowedNodeModel { ID = 1, AllowedDevices = new List<AllowedDeviceModel> { new AllowedDeviceModel { ID = 2 } } } }),
                await WebPages.Render("TrafficCalc", "~/Views/TrafficCalc/Index.cshtml")
            };

            // The three main pages are opened from the nav bar.
            Assert.Empty(WebPages.Unreached("CallsTransfer", pages, "Index"));
            // The same combined list serves all three checks, so a URL to ImportCalls on a
            // transfer page also counts.
            Assert.Empty(WebPages.Unreached("ImportCalls", pages, "Index"));
            // With Index excepted, every other TrafficCalc action must be linked from its Index
            // view or from the transfer and import pages.
            Assert.Empty(WebPages.Unreached("TrafficCalc", pages, "Index"));
        }
    }
}
