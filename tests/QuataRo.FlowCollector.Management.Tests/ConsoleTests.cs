/*
 * Checks how ManagementHost routes tree nodes and toolbar clicks to the applets it is given, and
 * how ReportInfo reads a report definition. Applet is a UserControl test double that claims every
 * key starting with its prefix and logs each Show, Hide and toolbar call. It also adds or removes
 * a toolbar button named X plus its prefix, so the tests can check both the calls and the host's
 * buttons. The report test writes a minimal report definition to a temp file and deletes it in
 * finally.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;
using Xunit;

namespace QuataRo.FlowCollector.Management.Tests
{
    /// <summary>The console's host routes tree nodes and toolbar buttons to its applets.</summary>
    public class ConsoleTests
    {
        private class Applet : UserControl, IManagementApplet
        {
            private readonly string prefix;
            private IManagementHost host;
            public readonly List<string> Calls = new List<string>();

            public Applet(string prefix) { this.prefix = prefix; }
            public bool CanHide() { return true; }
            /// <summary>
            /// The prefix match decides which applet the host hands a key to.
            /// </summary>
            public bool CanProcess(string key) { return key.StartsWith(prefix); }
            public bool ItemClick(string key) { return false; }
            /// <summary>
            /// new hides the UserControl members, so the host's calls through IManagementApplet
            /// reach these methods; Hide returns false and Show returns true.
            /// </summary>
            public new bool Hide() { Calls.Add("Hide"); host.RemoveButton("X" + prefix); return false; }
            public void Init(IManagementHost host) { this.host = host; }
            public bool PopupMenu(string key) { return false; }
            public new bool Show(string key) { Calls.Add("Show " + key); host.AddButton("X" + prefix, "x"); return true; }
            public bool ToolbarPressed(string key) { Calls.Add("Toolbar " + key); return true; }
            public bool IsSearchSupported() { return false; }
            public bool StartSearch(string searchText) { return false; }
        }

        [Fact]
        public void SelectNode_ShowsTheAppletOfTheKeyAndSwapsItsButtons()
        {
            var service = new Applet("NETFLOW:");
            var storage = new Applet("STORAGE");
            using (var host = new ManagementHost(new Dictionary<string, object>(), new IManagementApplet[] { service, storage }))
            {
                // The host form is shown and its messages are pumped once before any node is
                // selected.
                host.Show();
                Application.DoEvents();
                // Selecting the short key NETFLOW is expected to show the service applet with the
                // full key NETFLOW:standalone and to add its button.
                host.SelectNode("NETFLOW");
                Assert.Same(service, host.CurrentApplet);
                Assert.Equal("Show NETFLOW:standalone", service.Calls.Last());
                Assert.NotNull(host.Toolbar.Items["XNETFLOW:"]);

                // Switching applets hides the current applet, which removes its button, and shows
                // the next one, which adds its own.
                host.SelectNode("STORAGE");
                Assert.Equal("Hide", service.Calls.Last());
                Assert.Null(host.Toolbar.Items["XNETFLOW:"]);
                Assert.NotNull(host.Toolbar.Items["XSTORAGE"]);

                // REFRESH must go to the applet that is now current, the storage applet.
                host.Toolbar.Items["REFRESH"].PerformClick();
                Assert.Equal("Toolbar REFRESH", storage.Calls.Last());
            }
        }

        [Fact]
        public void AddTreeSubitem_PutsTheNodeUnderItsParent()
        {
            using (var host = new ManagementHost(new Dictionary<string, object>(), new IManagementApplet[0]))
            {
                // The parent key NETFLOW is expected to resolve to the node named
                // NETFLOW:standalone.
                host.AddTreeSubitem("NETFLOWCONFIG", "Configuration", "NETFLOW");
                TreeNode node = host.Tree.Nodes.Find("NETFLOWCONFIG", true).Single();
                Assert.Equal("NETFLOW:standalone", node.Parent.Name);
            }
        }

        [Fact]
        public void Report_ReadsDataSetsAndTakesQueryParametersFromReportParameters()
        {
            string rdl = Path.GetTempFileName();
            // The report has one data set, Top, whose query parameter reads the report parameter
            // From; From has a default value, and no parameter To exists.
            File.WriteAllText(rdl, @"<Report xmlns='http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition'>
  <DataSources><DataSource Name='Flows'><ConnectionProperties><ConnectString>Data Source=.</ConnectString></ConnectionProperties></DataSource></DataSources>
  <DataSets><DataSet Name='Top'><Query><DataSourceName>Flows</DataSourceName><CommandText>SELECT 1</CommandText>
    <QueryParameters><QueryParameter Name='@From'><Value>=Parameters!From.Value</Value></QueryParameter></QueryParameters></Query></DataSet></DataSets>
  <ReportParameters><ReportParameter Name='From'><DataType>DateTime</DataType><DefaultValue><Values><Value>2024-01-02</Value></Values></DefaultValue></ReportParameter></ReportParameters>
</Report>");
            try
            {
                var report = new LocalReport { ReportPath = rdl };
                ReportParameterInfoCollection parameters = report.GetParameters();
                // GetDataSourceNames is expected to return the data set name, not the data source
                // name Flows.
                Assert.Equal(new[] { "Top" }, report.GetDataSourceNames());
                // Evaluate turns the parameter expression into the text of its default value; a
                // parameter that is not defined gives DBNull.
                Assert.Equal("2024-01-02", ReportInfo.Evaluate("=Parameters!From.Value", parameters));
                Assert.Equal(System.DBNull.Value, ReportInfo.Evaluate("=Parameters!To.Value", parameters));
                // GetData for a data set that is not defined returns null.
                Assert.Null(new ReportInfoProbe(rdl).Data("Missing"));
            }
            finally
            {
                File.Delete(rdl);
            }
        }

        private class ReportInfoProbe
        {
            private readonly ReportInfo info;
            /// <summary>
            /// Constructs and initializes in one step so Data can call GetData straight away,
            /// passing null and an empty string for the remaining arguments.
            /// </summary>
            public ReportInfoProbe(string path) { info = new ReportInfo(path); info.Initialize(); }
            public object Data(string name) { return info.GetData(name, null, ""); }
        }
    }
}
