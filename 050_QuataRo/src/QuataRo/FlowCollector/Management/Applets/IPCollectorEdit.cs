/*
 * Provides a settings panel, hosted by a management shell, for a flow collector service. It loads
 * the collector configuration into text boxes, drop-downs and a checkable list of flow sources,
 * tracks edits in a dirty flag, and on Save writes them back and signals the service. The host
 * drives the order: Init stores the host and connection string, Show adds the Save button and
 * loads data, and Hide offers to save pending edits and removes the buttons. Flow sources are
 * edited on a copy in a modal dialog, and a status link reports on the standalone service, can
 * start it, and rechecks five seconds later.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Windows.Forms;
using BrightIdeasSoftware;
using IPCollector;
using QuataRo.FlowCollector.Licensing;
using QuataRo.Shared.Components;
using QuataRo.Shared.Extensions;
using QuataRo.Shared.TableControl;

namespace QuataRo.FlowCollector.Management.Applets
{
  internal class IPCollectorEdit : UserControl, IManagementApplet
  {
    private IManagementHost _host;
    private string _cnString;
    /// <summary>
    /// Set by edits to any bound control or to the flow source list, and cleared only after a
    /// reload or a successful save; Hide reads it to decide whether to prompt.
    /// </summary>
    private bool _isDirty;
    /// <summary>
    /// Connection string written back by Save. It comes from the configuration, or from the host's
    /// connection string when the configuration holds none.
    /// </summary>
    private SqlConnectionStringBuilder _serviceCnString;
    /// <summary>
    /// Typed wrapper over FlowSources, so the selection and objects come back as FlowSource without
    /// casts.
    /// </summary>
    private readonly TypedObjectListView<FlowSource> _view;
    /// <summary>
    /// 1024 * 1024, used to convert between the byte size stored in the configuration and the
    /// megabytes shown in the text box.
    /// </summary>
    private const int MB = 1048576;
    /// <summary>
    /// Last key passed to PopupMenu.
    /// </summary>
    private string CurrentMenuKey;

    private IContainer components;
    internal TextBox txtPort;
    internal Label lblPort;
    internal FrameBar FrameBar1;
    internal Label lblLogPath;
    internal TextBox txtLogsFolder;
    internal Button cmdBrowse;
    internal Label lblMaxLogSize;
    internal TextBox txtMaxLogSize;
    internal Label lblLogSize2;
    internal LinkLabel lblSvcTip;
    internal PictureBox picInfo2;
    internal FrameBar FrameBar3;
    internal Timer tmrRefreshService;
    internal ComboBox cmbLogLevel;
    internal Label lblLogLevel;
    internal PictureBox PictureBox1;
    internal Label lblPortsDescription;
    internal Label lblNewFileInterval;
    internal ComboBox cmbNewLogPeriod;
    internal ComboBox cmbCompressionMode;
    internal Label lblCompressionMode;
    internal CheckBox chkRespectTimeZone;
    internal ObjectListView FlowSources;
    internal OLVColumn colAddress;
    internal OLVColumn colDescription;
    internal Button cmdAdd;
    internal Button cmdRemove;
    internal Label Label1;
    internal ContextMenuStrip FlowSourcesContext;
    internal ToolStripMenuItem AddToolStripMenuItem;
    internal ToolStripMenuItem EditToolStripMenuItem;
    internal ToolStripMenuItem RemoveToolStripMenuItem;
    internal Panel pnlStandalone;
    internal Panel pnlFenbelix;
    internal LinkLabel lnkConfigureSQL;
    internal Label Label4;
    internal TextBox txtDatabaseName;
    internal Label Label3;
    internal TextBox txtUserName;
    internal Label Label2;
    internal TextBox txtSQLServerName;
    internal Label lblDatabaseInfo;
    internal FrameBar FrameBar2;

    public void Init(IManagementHost host)
    {
      _host = host;
      _cnString = Convert.ToString(_host.GetOption("CONNECTIONSTRINGNET"));
      // Registers the NETFLOWCONFIG node that CanProcess later matches by prefix.
      _host.AddTreeSubitem("NETFLOWCONFIG", FlowCollector.Applets.AppletConfiguration, "NETFLOW");
    }

    public bool ItemClick(string Key)
    {
      return false;
    }

    public bool PopupMenu(string Key)
    {
      CurrentMenuKey = Key;
      return false;
    }

    public bool ToolbarPressed(string key)
    {
      // Upper-casing makes toolbar keys case-insensitive, so "save" and "Save" both save.
      switch (key.ToUpperInvariant())
      {
        case "REFRESH":
          RefreshList();
          return true;
        case "SAVE":
          Save();
          return true;
      }
      return false;
    }

    public bool TreeAfterLabelEdit(string Key, ref int Cancel, string NewString)
    {
      return false;
    }

    public bool TreeBeforeLabelEdit(string Key, string Cancel)
    {
      return false;
    }

    public bool IsSearchSupported()
    {
      return true;
    }

    public bool StartSearch(string searchText)
    {
      ListViewFiltering.TimedFilter(FlowSources, searchText);
      return true;
    }

    public bool CanProcess(string key)
    {
      return key.StartsWith("NETFLOWCONFIG");
    }

    public bool CanHide()
    {
      return true;
    }

    public bool Show(string key)
    {
      // Show and Hide must stay paired: Hide removes exactly the SEP and SAVE buttons added here.
      _host.AddButton("SEP", string.Empty, ManagementButtonTypeEnum.Splitter);
      _host.AddButton("SAVE", FlowCollector.Applets.SaveItem, ManagementButtonTypeEnum.ButtonText);
      RefreshList();
      return true;
    }

    public bool Hide()
    {
      // Declining the prompt drops the edits, because the next Show reloads from the stored
      // configuration.
      if (_isDirty)
        if (
          MessageBox.Show(FlowCollector.Applets.ConfigurationNotSavedQuestion, null, MessageBoxButtons.YesNo,
                          MessageBoxIcon.Question) == DialogResult.Yes)
          Save();

      _host.RemoveButton("SEP");
      _host.RemoveButton("SAVE");
      return false;
    }

    private void RefreshList()
    {
      FlowCollectorConfig config = global::FlowCollector.Applets.ConfigurationController.ReadConfiguration();
      // Converts the stored byte size back to megabytes: 10485760 bytes appears as "10".
      FlowSources.SetObjects(config.FlowSources);
      txtPort.Text = config.Ports;
      txtLogsFolder.Text = config.TextLogPath;
      txtMaxLogSize.Text = (config.MaxBinFileSize / MB).ToString(CultureInfo.InvariantCulture);

      var svrBuilder = new SqlConnectionStringBuilder(_cnString);
      _serviceCnString = new SqlConnectionStringBuilder
        {
          ConnectionString = config.ConnectionString.IsNullOrWhitespace() ? svrBuilder.ConnectionString : config.ConnectionString
        };
      cmbLogLevel.DataSource = Enum.GetValues(typeof (LogLevels));
      cmbLogLevel.SelectedItem = config.LogLevel;

      chkRespectTimeZone.Checked = config.RespectTimeZone;

      cmbCompressionMode.DataSource = Enum.GetValues(typeof (CompressionMode));
      cmbCompressionMode.SelectedItem = config.CompressionMode;

      cmbNewLogPeriod.DataSource = Enum.GetValues(typeof (NewLogPeriod));
      cmbNewLogPeriod.SelectedItem = config.NewLogPeriod;

      pnlStandalone.Show();
      pnlFenbelix.Hide();

      // Creates the logs folder if it is missing; an existing folder is left unchanged.
      Directory.CreateDirectory(txtLogsFolder.Text);
      RefreshServiceStatus();
      // Filling the text boxes and combo boxes above raises TextChanged and SelectedIndexChanged,
      // which call MarkDirty. The flag is cleared last so a fresh load never counts as an unsaved
      // edit.
      _isDirty = false;
    }

    private void Save()
    {
      // Reads the current configuration again so that fields this panel does not show keep their
      // stored values.
      FlowCollectorConfig config = global::FlowCollector.Applets.ConfigurationController.ReadConfiguration();
      config.Ports = txtPort.Text;
      // The single logs folder box sets both the binary and the text log path.
      config.BinLogPath = txtLogsFolder.Text;
      config.TextLogPath = txtLogsFolder.Text;
      config.AggregateType = AggregatorType.CustomDatabase;
      // Widening to long before multiplying keeps large sizes from overflowing int: 4096 MB gives
      // 4294967296 bytes. An empty box or one that is not a plain integer shows the error, and
      // nothing is saved or signalled.
      try
      {
        config.MaxBinFileSize = Convert.ToInt64(int.Parse(txtMaxLogSize.Text))*MB;
      }
      catch (Exception ex) when (ex is FormatException || ex is OverflowException)
      {
        QuataRo.Shared.Dialogs.GlobalErrorHandler.ShowExceptionMessage(ex, null);
        return;
      }
      config.ConnectionString = _serviceCnString.ConnectionString;
      config.LogLevel = (LogLevels) cmbLogLevel.SelectedValue;
      config.CompressionMode = (CompressionMode) cmbCompressionMode.SelectedItem;
      config.NewLogPeriod = (NewLogPeriod) cmbNewLogPeriod.SelectedItem;
      config.RespectTimeZone = chkRespectTimeZone.Checked;
      // The list's objects, including their checked IsActive state, replace the stored flow
      // sources as a whole.
      config.FlowSources = _view.Objects.ToList();
      global::FlowCollector.Applets.ConfigurationController.SaveConfiguration(config);
      // Sent only after the save succeeds, so the service reloads what was just written.
      global::FlowCollector.Applets.ConfigurationController.SendServiceSignal();
      _isDirty = false;
    }

    private void MarkDirty(object sender, EventArgs e)
    {
      _isDirty = true;
    }

    private void cmdBrowse_Click(object sender, EventArgs e)
    {
      using (var dialog = new FolderBrowserDialog
      {
        SelectedPath = txtLogsFolder.Text,
        ShowNewFolderButton = true
      })
        if (dialog.ShowDialog() == DialogResult.OK)
          txtLogsFolder.Text = dialog.SelectedPath;
    }

    private void RefreshServiceStatus()
        {
          // Any state other than Running, including a pending start, gets the not-running advice
          // and the warning icon.
          if (ServiceInstallerAPI.ServiceStatus(string.Format("FLOWCOLLECTOR.{0}", "standalone")) == ServiceControllerStatus.Running)
          {
            LinkTextBuilder.SetLinkText(lblSvcTip, FlowCollector.Applets.NetflowServiceRunningAdvice);
            picInfo2.Image = ActionIcons.info;
          }
          else
          {
            LinkTextBuilder.SetLinkText(lblSvcTip, FlowCollector.Applets.NetflowServiceNotRunningAdvice);
            picInfo2.Image = ActionIcons.SmallWarning;
          }
    }

    private void lblSvcTip_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      // The link data strings must match those placed in the advice texts by LinkTextBuilder. Any
      // other value is ignored.
      switch (e.Link.LinkData.ToString())
      {
        case "lnk://ShowLog":
          _host.SelectNode("NETFLOWHISTORY:standalone");
          break;
        case "lnk://Start":
          // The link stays disabled until the timer tick, which prevents repeated start requests
          // while the service starts.
          lblSvcTip.Enabled = false;
          ServiceInstallerAPI.StartService(string.Format("FLOWCOLLECTOR.{0}", "standalone"));
          tmrRefreshService.Start();
          break;
        case "lnk://GoSvc":
          _host.SelectNode("NETFLOW:standalone");
          break;
      }
    }

    private void tmrRefreshService_Tick(object sender, EventArgs e)
    {
      // Stopping first makes the 5000 ms timer fire once per start request.
      tmrRefreshService.Stop();
      lblSvcTip.Enabled = true;
      RefreshServiceStatus();
    }

    private void FlowSourceAdd_Click(object sender, EventArgs e)
    {
      // The new entry starts with a loopback address and is active. It is added to the list only
      // if the dialog closes with OK.
      var item = new FlowSource
      {
        Address = "127.0.0.1",
        Description = string.Empty,
        IsActive = true
      };

      using (frmExporterEdit f = new frmExporterEdit())
      {
        f.DataItem.DataSource = item;
        if (f.ShowDialog() == DialogResult.OK)
        {
          FlowSources.AddObject(item);
          FlowSources.SelectObject(item);
        }
      }
      // Marks the panel dirty whichever way the dialog closed.
      _isDirty = true;
    }

    private void FlowSourceRemove_Click(object sender, EventArgs e)
    {
      // The guard skips RemoveObjects when nothing is selected; the dirty flag is set in both
      // cases.
      if (FlowSources.SelectedObjects.Count > 0)
      {
        FlowSources.RemoveObjects(FlowSources.SelectedObjects);
      }
      _isDirty = true;
    }

    private void EditCurrentFlowSource()
    {
      // Editing needs exactly one selected row; with none or several the method does nothing.
      if (FlowSources.SelectedObjects.Count != 1)
        return;

      var sel = _view.SelectedObject;

      // The dialog works on a copy, so Cancel leaves the listed object untouched. Values are
      // copied back only after OK.
      var item = new FlowSource
      {
        Address = sel.Address,
        Description = sel.Description,
        IsActive = sel.IsActive
      };

      using (frmExporterEdit f = new frmExporterEdit())
      {
        f.DataItem.DataSource = item;
        if (f.ShowDialog() != DialogResult.OK)
          return;
      }

      sel.Address = item.Address;
      sel.Description = item.Description;
      sel.IsActive = item.IsActive;
      // RefreshObject redraws the row, since the properties changed outside the list.
      FlowSources.RefreshObject(sel);
      _isDirty = true;
    }

    #region Events

    private void FlowSources_DoubleClick(object sender, EventArgs e)
    {
      EditCurrentFlowSource();
    }

    private void FlowSources_SelectionChanged(object sender, EventArgs e)
    {
      cmdRemove.Enabled = FlowSources.SelectedObjects.Count > 0;
    }

    /// <summary>
    /// The check boxes are bound to IsActive, so toggling one changes a flow source and must mark
    /// the panel dirty.
    /// </summary>
    private void FlowSources_ItemChecked(object sender, ItemCheckedEventArgs e)
    {
      _isDirty = true;
    }

    private void FlowSources_KeyPress(object sender, KeyPressEventArgs e)
    {
      // Enter opens the editor for the selected row, the same as a double-click.
      if(e.KeyChar == '\r')
      {
        EditCurrentFlowSource();
      }
    }

    #endregion

    public IPCollectorEdit()
    {
      InitializeComponent();
      // Must follow InitializeComponent, because FlowSources is null until then.
      _view = new TypedObjectListView<FlowSource>(FlowSources);
    }

    [System.Diagnostics.DebuggerNonUserCode]
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
        components.Dispose();
      base.Dispose(disposing);
    }

    /// <summary>
    /// Sends every text, selection and check change to MarkDirty, and reuses the double-click
    /// handler for the Edit menu item. Cell editing is limited to F2, and the Description column
    /// cannot be edited in place.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent()
    {
      components = new Container();
      var resources = new ComponentResourceManager(typeof (IPCollectorEdit));
      txtPort = new TextBox();
      lblPort = new Label();
      lblLogPath = new Label();
      txtLogsFolder = new TextBox();
      cmdBrowse = new Button();
      lblMaxLogSize = new Label();
      txtMaxLogSize = new TextBox();
      lblLogSize2 = new Label();
      lblSvcTip = new LinkLabel();
      tmrRefreshService = new Timer(components);
      cmbLogLevel = new ComboBox();
      lblLogLevel = new Label();
      lblPortsDescription = new Label();
      lblNewFileInterval = new Label();
      cmbNewLogPeriod = new ComboBox();
      cmbCompressionMode = new ComboBox();
      lblCompressionMode = new Label();
      chkRespectTimeZone = new CheckBox();
      PictureBox1 = new PictureBox();
      picInfo2 = new PictureBox();
      FlowSources = new ObjectListView();
      colAddress = new OLVColumn();
      colDescription = new OLVColumn();
      FlowSourcesContext = new ContextMenuStrip(components);
      AddToolStripMenuItem = new ToolStripMenuItem();
      EditToolStripMenuItem = new ToolStripMenuItem();
      RemoveToolStripMenuItem = new ToolStripMenuItem();
      cmdAdd = new Button();
      cmdRemove = new Button();
      Label1 = new Label();
      FrameBar1 = new FrameBar();
      FrameBar3 = new FrameBar();
      pnlStandalone = new Panel();
      pnlFenbelix = new Panel();
      FrameBar2 = new FrameBar();
      lnkConfigureSQL = new LinkLabel();
      Label4 = new Label();
      txtDatabaseName = new TextBox();
      Label3 = new Label();
      txtUserName = new TextBox();
      Label2 = new Label();
      txtSQLServerName = new TextBox();
      lblDatabaseInfo = new Label();
      ((ISupportInitialize) PictureBox1).BeginInit();
      ((ISupportInitialize) picInfo2).BeginInit();
      ((ISupportInitialize) FlowSources).BeginInit();
      FlowSourcesContext.SuspendLayout();
      pnlStandalone.SuspendLayout();
      pnlFenbelix.SuspendLayout();
      SuspendLayout();
      //
      // txtPort
      //
      resources.ApplyResources(txtPort, "txtPort");
      txtPort.Name = "txtPort";
      txtPort.TextChanged += MarkDirty;
      //
      // lblPort
      //
      resources.ApplyResources(lblPort, "lblPort");
      lblPort.Name = "lblPort";
      //
      // lblLogPath
      //
      resources.ApplyResources(lblLogPath, "lblLogPath");
      lblLogPath.Name = "lblLogPath";
      //
      // txtLogsFolder
      //
      resources.ApplyResources(txtLogsFolder, "txtLogsFolder");
      txtLogsFolder.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
      txtLogsFolder.AutoCompleteSource = AutoCompleteSource.FileSystemDirectories;
      txtLogsFolder.Name = "txtLogsFolder";
      txtLogsFolder.TextChanged += MarkDirty;
      //
      // cmdBrowse
      //
      resources.ApplyResources(cmdBrowse, "cmdBrowse");
      cmdBrowse.Name = "cmdBrowse";
      cmdBrowse.UseVisualStyleBackColor = true;
      cmdBrowse.Click += cmdBrowse_Click;
      //
      // lblMaxLogSize
      //
      resources.ApplyResources(lblMaxLogSize, "lblMaxLogSize");
      lblMaxLogSize.Name = "lblMaxLogSize";
      //
      // txtMaxLogSize
      //
      resources.ApplyResources(txtMaxLogSize, "txtMaxLogSize");
      txtMaxLogSize.Name = "txtMaxLogSize";
      txtMaxLogSize.TextChanged += MarkDirty;
      //
      // lblLogSize2
      //
      resources.ApplyResources(lblLogSize2, "lblLogSize2");
      lblLogSize2.Name = "lblLogSize2";
      //
      // lblSvcTip
      //
      resources.ApplyResources(lblSvcTip, "lblSvcTip");
      lblSvcTip.Name = "lblSvcTip";
      lblSvcTip.TabStop = true;
      lblSvcTip.LinkClicked += lblSvcTip_LinkClicked;
      //
      // tmrRefreshService
      //
      tmrRefreshService.Interval = 5000;
      tmrRefreshService.Tick += tmrRefreshService_Tick;
      //
      // cmbLogLevel
      //
      cmbLogLevel.DropDownStyle = ComboBoxStyle.DropDownList;
      cmbLogLevel.FormattingEnabled = true;
      resources.ApplyResources(cmbLogLevel, "cmbLogLevel");
      cmbLogLevel.Name = "cmbLogLevel";
      cmbLogLevel.SelectedIndexChanged += MarkDirty;
      //
      // lblLogLevel
      //
      resources.ApplyResources(lblLogLevel, "lblLogLevel");
      lblLogLevel.Name = "lblLogLevel";
      //
      // lblPortsDescription
      //
      resources.ApplyResources(lblPortsDescription, "lblPortsDescription");
      lblPortsDescription.Name = "lblPortsDescription";
      //
      // lblNewFileInterval
      //
      resources.ApplyResources(lblNewFileInterval, "lblNewFileInterval");
      lblNewFileInterval.Name = "lblNewFileInterval";
      //
      // cmbNewLogPeriod
      //
      cmbNewLogPeriod.DropDownStyle = ComboBoxStyle.DropDownList;
      cmbNewLogPeriod.FormattingEnabled = true;
      resources.ApplyResources(cmbNewLogPeriod, "cmbNewLogPeriod");
      cmbNewLogPeriod.Name = "cmbNewLogPeriod";
      cmbNewLogPeriod.SelectedIndexChanged += MarkDirty;
      //
      // cmbCompressionMode
      //
      cmbCompressionMode.DropDownStyle = ComboBoxStyle.DropDownList;
      cmbCompressionMode.FormattingEnabled = true;
      resources.ApplyResources(cmbCompressionMode, "cmbCompressionMode");
      cmbCompressionMode.Name = "cmbCompressionMode";
      cmbCompressionMode.SelectedIndexChanged += MarkDirty;
      //
      // lblCompressionMode
      //
      resources.ApplyResources(lblCompressionMode, "lblCompressionMode");
      lblCompressionMode.Name = "lblCompressionMode";
      //
      // chkRespectTimeZone
      //
      resources.ApplyResources(chkRespectTimeZone, "chkRespectTimeZone");
      chkRespectTimeZone.Checked = true;
      chkRespectTimeZone.CheckState = CheckState.Checked;
      chkRespectTimeZone.Name = "chkRespectTimeZone";
      chkRespectTimeZone.UseVisualStyleBackColor = true;
      chkRespectTimeZone.CheckedChanged += MarkDirty;
      //
      // PictureBox1
      //
      PictureBox1.Image = ActionIcons.info;
      resources.ApplyResources(PictureBox1, "PictureBox1");
      PictureBox1.Name = "PictureBox1";
      PictureBox1.TabStop = false;
      //
      // picInfo2
      //
      resources.ApplyResources(picInfo2, "picInfo2");
      picInfo2.Name = "picInfo2";
      picInfo2.TabStop = false;
      //
      // FlowSources
      //
      FlowSources.AllColumns.Add(colAddress);
      FlowSources.AllColumns.Add(colDescription);
      resources.ApplyResources(FlowSources, "FlowSources");
      FlowSources.CellEditActivation = ObjectListView.CellEditActivateMode.F2Only;
      FlowSources.CheckBoxes = true;
      FlowSources.CheckedAspectName = "IsActive";
      FlowSources.Columns.AddRange(new ColumnHeader[] {colAddress, colDescription});
      FlowSources.ContextMenuStrip = FlowSourcesContext;
      FlowSources.FullRowSelect = true;
      FlowSources.IncludeHiddenColumnsInDataTransfer = true;
      FlowSources.Name = "FlowSources";
      FlowSources.SelectColumnsMenuStaysOpen = false;
      FlowSources.SelectColumnsOnRightClick = false;
      FlowSources.SelectColumnsOnRightClickBehaviour = ObjectListView.ColumnSelectBehaviour.None;
      FlowSources.ShowGroups = false;
      FlowSources.UseCompatibleStateImageBehavior = false;
      FlowSources.UseExplorerTheme = true;
      FlowSources.UseFiltering = true;
      FlowSources.View = View.Details;
      FlowSources.SelectionChanged += FlowSources_SelectionChanged;
      FlowSources.ItemChecked += FlowSources_ItemChecked;
      FlowSources.DoubleClick += FlowSources_DoubleClick;
      FlowSources.KeyPress += FlowSources_KeyPress;
      //
      // colAddress
      //
      colAddress.AspectName = "Address";
      colAddress.AutoCompleteEditor = false;
      colAddress.AutoCompleteEditorMode = AutoCompleteMode.None;
      resources.ApplyResources(colAddress, "colAddress");
      //
      // colDescription
      //
      colDescription.AspectName = "Description";
      colDescription.AutoCompleteEditor = false;
      colDescription.AutoCompleteEditorMode = AutoCompleteMode.None;
      colDescription.FillsFreeSpace = true;
      colDescription.IsEditable = false;
      resources.ApplyResources(colDescription, "colDescription");
      //
      // FlowSourcesContext
      //
      FlowSourcesContext.Items.AddRange(new ToolStripItem[] {AddToolStripMenuItem, EditToolStripMenuItem, RemoveToolStripMenuItem});
      FlowSourcesContext.Name = "FlowSourcesContext";
      resources.ApplyResources(FlowSourcesContext, "FlowSourcesContext");
      //
      // AddToolStripMenuItem
      //
      AddToolStripMenuItem.Name = "AddToolStripMenuItem";
      resources.ApplyResources(AddToolStripMenuItem, "AddToolStripMenuItem");
      AddToolStripMenuItem.Click += FlowSourceAdd_Click;
      //
      // EditToolStripMenuItem
      //
      EditToolStripMenuItem.Name = "EditToolStripMenuItem";
      resources.ApplyResources(EditToolStripMenuItem, "EditToolStripMenuItem");
      EditToolStripMenuItem.Click += FlowSources_DoubleClick;
      //
      // RemoveToolStripMenuItem
      //
      RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem";
      resources.ApplyResources(RemoveToolStripMenuItem, "RemoveToolStripMenuItem");
      RemoveToolStripMenuItem.Click += FlowSourceRemove_Click;
      //
      // cmdAdd
      //
      resources.ApplyResources(cmdAdd, "cmdAdd");
      cmdAdd.Name = "cmdAdd";
      cmdAdd.UseVisualStyleBackColor = true;
      cmdAdd.Click += FlowSourceAdd_Click;
      //
      // cmdRemove
      //
      resources.ApplyResources(cmdRemove, "cmdRemove");
      cmdRemove.Name = "cmdRemove";
      cmdRemove.UseVisualStyleBackColor = true;
      cmdRemove.Click += FlowSourceRemove_Click;
      //
      // Label1
      //
      resources.ApplyResources(Label1, "Label1");
      Label1.Name = "Label1";
      //
      // FrameBar1
      //
      resources.ApplyResources(FrameBar1, "FrameBar1");
      FrameBar1.Name = "FrameBar1";
      FrameBar1.TabStop = false;
      //
      // FrameBar3
      //
      resources.ApplyResources(FrameBar3, "FrameBar3");
      FrameBar3.Name = "FrameBar3";
      FrameBar3.TabStop = false;
      //
      // pnlStandalone
      //
      resources.ApplyResources(pnlStandalone, "pnlStandalone");
      pnlStandalone.Controls.Add(Label1);
      pnlStandalone.Controls.Add(FlowSources);
      pnlStandalone.Controls.Add(cmdAdd);
      pnlStandalone.Controls.Add(cmdRemove);
      pnlStandalone.Name = "pnlStandalone";
      //
      // pnlFenbelix
      //
      resources.ApplyResources(pnlFenbelix, "pnlFenbelix");
      pnlFenbelix.Controls.Add(FrameBar2);
      pnlFenbelix.Controls.Add(lnkConfigureSQL);
      pnlFenbelix.Controls.Add(Label4);
      pnlFenbelix.Controls.Add(txtDatabaseName);
      pnlFenbelix.Controls.Add(Label3);
      pnlFenbelix.Controls.Add(txtUserName);
      pnlFenbelix.Controls.Add(Label2);
      pnlFenbelix.Controls.Add(txtSQLServerName);
      pnlFenbelix.Controls.Add(lblDatabaseInfo);
      pnlFenbelix.Name = "pnlFenbelix";
      //
      // FrameBar2
      //
      resources.ApplyResources(FrameBar2, "FrameBar2");
      FrameBar2.Name = "FrameBar2";
      FrameBar2.TabStop = false;
      //
      // lnkConfigureSQL
      //
      resources.ApplyResources(lnkConfigureSQL, "lnkConfigureSQL");
      lnkConfigureSQL.Name = "lnkConfigureSQL";
      lnkConfigureSQL.TabStop = true;
      //
      // Label4
      //
      resources.ApplyResources(Label4, "Label4");
      Label4.Name = "Label4";
      //
      // txtDatabaseName
      //
      resources.ApplyResources(txtDatabaseName, "txtDatabaseName");
      txtDatabaseName.Name = "txtDatabaseName";
      txtDatabaseName.ReadOnly = true;
      //
      // Label3
      //
      resources.ApplyResources(Label3, "Label3");
      Label3.Name = "Label3";
      //
      // txtUserName
      //
      resources.ApplyResources(txtUserName, "txtUserName");
      txtUserName.Name = "txtUserName";
      txtUserName.ReadOnly = true;
      //
      // Label2
      //
      resources.ApplyResources(Label2, "Label2");
      Label2.Name = "Label2";
      //
      // txtSQLServerName
      //
      resources.ApplyResources(txtSQLServerName, "txtSQLServerName");
      txtSQLServerName.Name = "txtSQLServerName";
      txtSQLServerName.ReadOnly = true;
      //
      // lblDatabaseInfo
      //
      resources.ApplyResources(lblDatabaseInfo, "lblDatabaseInfo");
      lblDatabaseInfo.Name = "lblDatabaseInfo";
      //
      // IPCollectorEdit
      //
      resources.ApplyResources(this, "$this");
      AutoScaleMode = AutoScaleMode.Font;
      BackColor = SystemColors.ButtonFace;
      Controls.Add(pnlStandalone);
      Controls.Add(cmbCompressionMode);
      Controls.Add(lblCompressionMode);
      Controls.Add(cmbNewLogPeriod);
      Controls.Add(lblNewFileInterval);
      Controls.Add(chkRespectTimeZone);
      Controls.Add(lblLogLevel);
      Controls.Add(cmbLogLevel);
      Controls.Add(PictureBox1);
      Controls.Add(FrameBar3);
      Controls.Add(picInfo2);
      Controls.Add(lblPortsDescription);
      Controls.Add(lblSvcTip);
      Controls.Add(lblLogSize2);
      Controls.Add(txtMaxLogSize);
      Controls.Add(lblMaxLogSize);
      Controls.Add(cmdBrowse);
      Controls.Add(txtLogsFolder);
      Controls.Add(lblLogPath);
      Controls.Add(txtPort);
      Controls.Add(lblPort);
      Controls.Add(FrameBar1);
      Controls.Add(pnlFenbelix);
      Name = "IPCollectorEdit";
      ((ISupportInitialize) PictureBox1).EndInit();
      ((ISupportInitialize) picInfo2).EndInit();
      ((ISupportInitialize) FlowSources).EndInit();
      FlowSourcesContext.ResumeLayout(false);
      pnlStandalone.ResumeLayout(false);
      pnlStandalone.PerformLayout();
      pnlFenbelix.ResumeLayout(false);
      pnlFenbelix.PerformLayout();
      ResumeLayout(false);
      PerformLayout();
    }
  }
}
