/*
 * Program builds this window from ReadOptions and CreateApplets. The constructor lays out the
 * toolbar, tree and split panel, adds the fixed tree nodes and then calls Init on each applet.
 * Through Init the applets reach the IManagementHost methods and add their own buttons and nodes.
 * Before the selection changes and before the form closes, the host asks the shown applet CanHide,
 * so that applet can keep itself on screen. The search box sits last on the toolbar and passes
 * Enter to the shown applet when that applet supports search.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using QuataRo.FlowCollector.Licensing;
using QuataRo.FlowCollector.Management;
using QuataRo.FlowCollector.Management.Applets;
using QuataRo.Shared.Licensing;

namespace QuataRo.FlowCollector
{
    /// <summary>
    /// The management console's window and the host of its applets. The tree holds one node per
    /// applet key; selecting a node hides the applet shown before and shows the first applet whose
    /// CanProcess accepts the node's key. The toolbar holds the host's own buttons (refresh,
    /// activation) and those the shown applet adds; its clicks go to that applet's ToolbarPressed.
    /// </summary>
    internal class ManagementHost : Form, IManagementHost
    {
        /// <summary>
        /// Key of the activation button. ButtonPressed handles this key itself instead of passing
        /// it to the applet, and ButtonImage shows the "key2" resource for it.
        /// </summary>
        internal const string LicenseKey = "LICENSE";

        private readonly ToolStrip toolbar = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, ImageScalingSize = new Size(16, 16) };
        private readonly ToolStripTextBox txtSearch = new ToolStripTextBox { Name = "SEARCH", Alignment = ToolStripItemAlignment.Right, Width = 160 };
        private readonly TreeView tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private readonly SplitContainer split = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel1 };
        private readonly Dictionary<string, object> options;
        private readonly List<IManagementApplet> applets;
        /// <summary>
        /// The applet shown in the right panel, or null when the selected node has no applet.
        /// </summary>
        private IManagementApplet current;

        public ManagementHost(Dictionary<string, object> options, IEnumerable<IManagementApplet> applets)
        {
            this.options = options;
            this.applets = applets.ToList();

            Text = Applets.NetFlowDisplayName;
            ClientSize = new Size(1180, 760);
            StartPosition = FormStartPosition.CenterScreen;
            split.Panel1.Controls.Add(tree);
            Controls.Add(split);
            Controls.Add(toolbar);

            // The search box is not on the toolbar yet, so AddButton appends these two buttons at
            // the end.
            AddButton(TariscopeKeys.REFRESH, ReportViewerStrings.Refresh);
            AddButton(LicenseKey, "Activation");
            toolbar.Items.Add(txtSearch);
            txtSearch.KeyDown += TxtSearch_KeyDown;
            tree.BeforeSelect += Tree_BeforeSelect;
            tree.AfterSelect += Tree_AfterSelect;

            // Parents must be added before their children. The children name only the part before
            // ':', and FindNode matches that part to this node.
            AddTreeSubitem(string.Format("{0}:{1}", TariscopeKeys.NETFLOWKEY, global::FlowCollector.Applets.ConfigurationController.ApplicationName), Applets.NetFlow);
            AddTreeSubitem(string.Format("{0}:{1}", TariscopeKeys.NETFLOWHISTORYKEY, global::FlowCollector.Applets.ConfigurationController.ApplicationName), Applets.ObserverServiceLog, TariscopeKeys.NETFLOWKEY);
            AddTreeSubitem(TariscopeKeys.AGGREGATORKEY, "Aggregation", TariscopeKeys.NETFLOWKEY);
            AddTreeSubitem(TariscopeKeys.STORAGE, "Storage", TariscopeKeys.NETFLOWKEY);
            AddTreeSubitem(TariscopeKeys.REPORTS, "Reports", TariscopeKeys.NETFLOWKEY);

            // Init runs after the fixed nodes exist, so applets can hang their nodes under them,
            // and ExpandAll then opens those nodes too.
            foreach (IManagementApplet applet in this.applets)
                applet.Init(this);
            tree.ExpandAll();
        }

        /// <summary>The applets of the console, in the order their keys are looked up.</summary>
        internal static IEnumerable<IManagementApplet> CreateApplets()
        {
            // The order matters: ShowApplet takes the first applet whose CanProcess accepts a key.
            yield return new ServicesController();
            yield return new IPCollectorEdit();
            yield return new ServicesLogEdit();
            yield return new AggregatorEdit();
            yield return new StorageEdit();
            yield return new ReportEdit();
        }

        /// <summary>The host's options: the network collector's connection string from the settings.</summary>
        internal static Dictionary<string, object> ReadOptions()
        {
            ConnectionStringSettings cs = ConfigurationManager.ConnectionStrings[TariscopeKeys.CONNECTIONSTRINGNET];
            // A missing connection string is stored as an empty string, so GetOption returns ""
            // rather than null for this key.
            return new Dictionary<string, object> { { TariscopeKeys.CONNECTIONSTRINGNET, cs == null ? string.Empty : cs.ConnectionString } };
        }

        internal IManagementApplet CurrentApplet
        {
            get { return current; }
        }

        internal TreeView Tree
        {
            get { return tree; }
        }

        internal ToolStrip Toolbar
        {
            get { return toolbar; }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The tree panel starts 240 pixels wide, and FixedPanel keeps that width when the
            // window is resized.
            split.SplitterDistance = 240;
            toolbar.PerformLayout();
        }

        #region IManagementHost

        public void AddButton(string key, string buttonText, ManagementButtonTypeEnum buttontype = ManagementButtonTypeEnum.Button)
        {
            // A key already on the toolbar is ignored, and the first item added under that key
            // stays.
            if (toolbar.Items.ContainsKey(key))
                return;
            ToolStripItem item;
            switch (buttontype)
            {
                case ManagementButtonTypeEnum.Splitter:
                    item = new ToolStripSeparator();
                    break;
                case ManagementButtonTypeEnum.ComboBox:
                    item = new ToolStripComboBox { ToolTipText = buttonText };
                    break;
                case ManagementButtonTypeEnum.ButtonText:
                    item = new ToolStripButton(buttonText) { DisplayStyle = ToolStripItemDisplayStyle.Text };
                    break;
                default:
                    item = new ToolStripButton(buttonText, ButtonImage(key)) { DisplayStyle = ToolStripItemDisplayStyle.ImageAndText };
                    break;
            }
            item.Name = key;
            // Separators get no click handler, and every other item reports its key through
            // ButtonPressed.
            if (!(item is ToolStripSeparator))
                item.Click += (sender, e) => ButtonPressed(key);
            // New items go just before the search box, which keeps it last; before the box is
            // added, items are appended.
            int index = toolbar.Items.IndexOf(txtSearch);
            if (index < 0)
                toolbar.Items.Add(item);
            else
                toolbar.Items.Insert(index, item);
        }

        public void RemoveButton(string key)
        {
            // The indexer looks the item up by Name, which AddButton set to the key, so an unknown
            // key finds nothing and nothing happens.
            ToolStripItem item = toolbar.Items[key];
            if (item != null)
            {
                toolbar.Items.Remove(item);
                item.Dispose();
            }
        }

        public void SelectNode(string key)
        {
            TreeNode node = FindNode(key);
            if (node != null)
                tree.SelectedNode = node;
        }

        public object GetOption(string key)
        {
            object value;
            return options.TryGetValue(key, out value) ? value : null;
        }

        public void AddTreeSubitem(string key, string text, string parentKey = "")
        {
            // Only a node whose name equals the key exactly prevents the add; a node that matches
            // by the part before ':' alone does not.
            if (FindNode(key) != null && FindNode(key).Name == key)
                return;
            // An empty parent key, or one that FindNode cannot match, puts the new node at the
            // root.
            TreeNode parent = string.IsNullOrEmpty(parentKey) ? null : FindNode(parentKey);
            TreeNode node = new TreeNode(text) { Name = key };
            if (parent == null)
                tree.Nodes.Add(node);
            else
                parent.Nodes.Add(node);
        }

        #endregion

        /// <summary>
        /// The node with this key, else the one whose key has the same part before ":" (so
        /// "NETFLOW" finds "NETFLOW:standalone" and "NETFLOWCONFIG:standalone" finds "NETFLOWCONFIG").
        /// </summary>
        private TreeNode FindNode(string key)
        {
            // The tree is walked depth-first in display order, so within either kind of match the
            // node highest in the tree wins.
            List<TreeNode> all = AllNodes(tree.Nodes).ToList();
            string stem = key.Split(':')[0];
            // The exact name is tried over the whole tree before any comparison of the part before
            // ':'.
            return all.FirstOrDefault(n => n.Name == key) ?? all.FirstOrDefault(n => n.Name.Split(':')[0] == stem);
        }

        private static IEnumerable<TreeNode> AllNodes(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                yield return n;
                foreach (TreeNode c in AllNodes(n.Nodes))
                    yield return c;
            }
        }

        private static Image ButtonImage(string key)
        {
            object res = AppletImages.ResourceManager.GetObject(key == LicenseKey ? "key2" : key, AppletImages.Culture);
            // Icons are scaled to 16 by 16 pixels and turned into a bitmap. Other resources are
            // used as images if they are images, and a missing resource gives a button with no
            // image.
            Icon icon = res as Icon;
            return icon != null ? new Icon(icon, 16, 16).ToBitmap() : res as Image;
        }

        private void Tree_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        {
            // Cancelling here keeps the current node selected, so AfterSelect and ShowApplet do
            // not run.
            if (current != null && !current.CanHide())
                e.Cancel = true;
        }

        private void Tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            ShowApplet(e.Node.Name);
        }

        private void ShowApplet(string key)
        {
            // The old applet is hidden and removed before the new one is looked up, so a key that
            // no applet accepts leaves the right panel empty.
            if (current != null)
            {
                current.Hide();
                split.Panel2.Controls.Remove((Control)current);
                current = null;
            }
            IManagementApplet applet = applets.FirstOrDefault(a => a.CanProcess(key));
            // When no applet accepts the key, the search box keeps whatever state the previous
            // applet left it in.
            if (applet == null)
                return;
            Control control = (Control)applet;
            control.Dock = DockStyle.Fill;
            split.Panel2.Controls.Add(control);
            current = applet;
            txtSearch.Enabled = applet.IsSearchSupported();
            // Show receives the node's full key, so one applet can tell apart the several keys its
            // CanProcess accepts.
            applet.Show(key);
        }

        private void ButtonPressed(string key)
        {
            // The activation wizard opens modally, and this key never reaches an applet.
            if (key == LicenseKey)
            {
                using (frmActivationWizard wizard = new frmActivationWizard(FlowCollectorLicenseController.ApplicationName, FlowCollectorLicenseController.GetPublicKey(), string.Empty))
                    wizard.ShowDialog(this);
                return;
            }
            if (current != null)
                current.ToolbarPressed(key);
        }

        private void TxtSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && current != null && current.IsSearchSupported())
            {
                current.StartSearch(txtSearch.Text);
                // Suppressing the key press keeps the Enter from reaching the text box once the
                // search has started.
                e.SuppressKeyPress = true;
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // An applet that refuses to hide also keeps the window from closing.
            if (current != null && !current.CanHide())
            {
                e.Cancel = true;
                return;
            }
            // The shown applet is hidden before the form closes, just as when another node is
            // selected.
            if (current != null)
                current.Hide();
            base.OnFormClosing(e);
        }
    }
}
