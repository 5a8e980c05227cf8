/*
 * Edits the storage section of the standalone aggregator configuration: the storage type (MS SQL,
 * MySQL or text file), its connection settings, the set of flow fields to store and the insert
 * command text. Show adds the toolbar buttons, loads every known field into _allFields and calls
 * RefreshList, which copies the saved configuration into the controls. After that, check boxes,
 * preset choices and text edits change _selectedFields and the dirty flag, and they regenerate the
 * command text through BuildInsertCommandText. Save writes the controls back into _storageConfig,
 * stores the whole standalone configuration as XML inside the main configuration and signals the
 * service. Hide offers to save unsaved edits and removes the buttons that Show added.
 */
namespace QuataRo.FlowCollector.Management
{
    using BrightIdeasSoftware;
    using global::FlowCollector.Aggregator;
    using global::FlowCollector.Aggregator.Standalone;
    using global::FlowCollector.Applets;
    using CollectorMC.Applets;
    using IPCollector;
    using MySql.Data.MySqlClient;
    using QuataRo.FlowCollector.Configuration;
    using QuataRo.FlowCollector.Properties;
    using QuataRo.Shared.Binary;
    using QuataRo.Shared.Extensions;
    using QuataRo.Shared.TableControl;
    using QuataRo.Shared.Dialogs;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Windows.Forms;

    /// <summary>
    /// Management applet hosted through IManagementHost. _allFields must be filled by Show before
    /// RefreshList, Save or BuildInsertCommandText run, because all three read it.
    /// </summary>
    public class StorageEdit : UserControl, IManagementApplet
    {
        private IContainer components;
        private IManagementHost _host;
        /// <summary>
        /// Set by text edits and by every command rebuild. RefreshList and Save clear it, and Hide
        /// reads it to decide whether to prompt.
        /// </summary>
        private bool _isDirty;
        /// <summary>
        /// Working copy of the storage settings. RefreshList replaces it with the copy read from
        /// disk, and Save fills it from the controls and writes it out.
        /// </summary>
        private StorageProperties _storageConfig;
        /// <summary>
        /// Every field that can be stored. Its rows fill the list view, and Save and
        /// BuildInsertCommandText look up selected types in it.
        /// </summary>
        private List<AggregateTemplateItem> _allFields;
        /// <summary>
        /// Checked field types. The list view has no check state of its own; it asks this list
        /// through BooleanCheckStateGetter.
        /// </summary>
        private List<TemplateType> _selectedFields = new List<TemplateType>();
        /// <summary>
        /// Command text that marks MS SQL bulk insert. RefreshList compares the saved command with
        /// it to set the bulk check box.
        /// </summary>
        private const string BulkInsertCommand = "bulk";
        private Button btMsSqlCreateDatabase;
        private Button btMsSqlCreateTable;
        private Button btMySqlCreateDatabase;
        private Button btMySqlCreateTable;
        private Button btSelectFileStorage;
        private Button btTextConnection;
        private CheckBox chkBulkInsert;
        private ComboBox cbFieldsSet;
        private ComboBox cbStorageType;
        private OLVColumn colChecked;
        private OLVColumn colDescription;
        private GroupBox grFile;
        private GroupBox grMySql;
        private Label label10;
        private Label label11;
        private Label label12;
        private Label label13;
        private Label label14;
        private Label label15;
        private Label label16;
        private Label label17;
        private Label label18;
        private Label label19;
        private Label label20;
        private Label label4;
        private Label label5;
        private Label label6;
        private Label label7;
        private Label label8;
        private Label label9;
        private Label lbFileHelp;
        private Label lCommand;
        private OLVColumn olvcDbColumn;
        private OLVColumn olvcField;
        private OLVColumn olvcName;
        private OLVColumn olvcVersion;
        private ObjectListView olvSavedFields;
        private GroupBox pnlMsSql;
        private LinkLabel btSetClearParams;
        private NumericUpDown numMaxStorageFileSize;
        private NumericUpDown numMySqlPort;
        private TextBox txInsertCommand;
        private TextBox txMsSqlDatabase;
        private TextBox txMsSqlLogin;
        private TextBox txMsSqlPwd;
        private TextBox txMsSqlServer;
        private TextBox txMsSqlTableName;
        private TextBox txMySqlDatabase;
        private TextBox txMySqlLogin;
        private TextBox txMySqlPwd;
        private TextBox txMySqlServer;
        private TextBox txMySqlTableName;
        private TextBox txTxtFileName;
        private TextBox txTxtFileSeparator;

        public StorageEdit()
        {
            this.InitializeComponent();
            // The three settings groups get the same location and size, so whichever one
            // cbStorageType_SelectedIndexChanged shows appears in the same place.
            this.grFile.Location = this.pnlMsSql.Location;
            this.grFile.Size = this.pnlMsSql.Size;
            this.grMySql.Location = this.pnlMsSql.Location;
            this.grMySql.Size = this.pnlMsSql.Size;
            // A row is checked exactly when its FlowField is in _selectedFields, so replacing that
            // list and calling BuildList re-checks the rows.
            this.olvSavedFields.BooleanCheckStateGetter = rowObject => this._selectedFields.Contains(((AggregateTemplateItem) rowObject).FlowField);
            // Gives the check column a text value, which sorting and grouping by that column use.
            this.colChecked.AspectGetter = rowObject => this._selectedFields.Contains(((AggregateTemplateItem) rowObject).FlowField) ? FlowCollector.Applets.ItemSelected : FlowCollector.Applets.ItemNotSelected;

            // Runs when the user toggles a row. The row's field is added to or removed from
            // _selectedFields, and the new state is returned so the list view applies it.
            this.olvSavedFields.BooleanCheckStatePutter = delegate (object rowObject, bool newValue) {
                // A manual change no longer matches any preset, so the preset combo goes back to
                // index 0. That handler's case 0 keeps the current selection.
                this.cbFieldsSet.SelectedIndex = 0;
                if (newValue)
                {
                    this._selectedFields.Add(((AggregateTemplateItem) rowObject).FlowField);
                }
                else
                {
                    this._selectedFields.Remove(((AggregateTemplateItem) rowObject).FlowField);
                }
                // Keeps the command text in step with the new field set. This also marks the
                // control dirty.
                this.BuildInsertCommandText();
                return newValue;
            };
        }

        bool IManagementApplet.CanHide()
        {
            return true;
        }

        bool IManagementApplet.CanProcess(string Key)
        {
            // Only the "STORAGE" key is handled by this applet; the comparison is case-sensitive.
            return (Key == "STORAGE");
        }

        bool IManagementApplet.Hide()
        {
            // Asks about saving only when something changed since the last load or save. Answering
            // No drops the edits.
            if (this._isDirty && (MessageBox.Show(FlowCollector.Applets.ConfigurationIsNotSavedDoYouWantToSave, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes))
            {
                this.Save();
            }
            // Removes the two toolbar buttons added in Show, so showing the applet again does not
            // duplicate them.
            this._host.RemoveButton("SEP");
            this._host.RemoveButton("SAVE");
            this.SaveState();
            return true;
        }

        void IManagementApplet.Init(IManagementHost host)
        {
            this._host = host;
            ListViewState.LocalizeListView(this.olvSavedFields, true);
        }

        public bool IsSearchSupported()
        {
            return true;
        }

        bool IManagementApplet.ItemClick(string Key)
        {
            return false;
        }

        bool IManagementApplet.PopupMenu(string Key)
        {
            return false;
        }

        /// <summary>
        /// Reloads the storage settings from disk into the controls, which drops unsaved edits.
        /// Several assignments here raise change events that rebuild the command text and set
        /// _isDirty, so the final steps restore the saved command and clear the flag.
        /// </summary>
        private void RefreshList()
        {
            StandaloneAggregatorConfiguration standaloneAggregatorConfig = ConfigurationController.ReadStandaloneAggregatorConfig();
            this._storageConfig = standaloneAggregatorConfig.Storage;
            // The StorageType value is used directly as the combo index, so the combo items must
            // follow the enum order; Save casts the index back the same way. Changing the index
            // shows the matching settings group.
            this.cbStorageType.SelectedIndex = (int) this._storageConfig.Type;
            switch (this._storageConfig.Type)
            {
                case StorageType.MsSql:
                {
                    // The builder parses the saved connection string into the separate server,
                    // login, password and database boxes.
                    SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(this._storageConfig.ConnectionString);
                    this.txMsSqlServer.Text = builder.DataSource;
                    this.txMsSqlLogin.Text = builder.UserID;
                    this.txMsSqlPwd.Text = builder.Password;
                    this.txMsSqlTableName.Text = this._storageConfig.TargetTableName;
                    this.txMsSqlDatabase.Text = builder.InitialCatalog;
                    break;
                }
                case StorageType.MySql:
                {
                    MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder(this._storageConfig.ConnectionString);
                    this.txMySqlServer.Text = builder.Server;
                    // Clamped so that NumericUpDown.Value does not throw for a port above the
                    // control's Maximum; a saved port of 70000 shows as 65535.
                    this.numMySqlPort.Value = Math.Min(builder.Port, (uint) this.numMySqlPort.Maximum);
                    this.txMySqlLogin.Text = builder.UserID;
                    this.txMySqlPwd.Text = builder.Password;
                    this.txMySqlTableName.Text = this._storageConfig.TargetTableName;
                    this.txMySqlDatabase.Text = builder.Database;
                    break;
                }
                case StorageType.TextFile:
                    // For a text file, ConnectionString holds the file path.
                    this.txTxtFileName.Text = this._storageConfig.ConnectionString;
                    this.txTxtFileSeparator.Text = this._storageConfig.ColumnDelimiter;
                    break;
            }
            // Written after the fields above so that the saved command replaces the text generated
            // by their TextChanged handlers.
            this.txInsertCommand.Text = this._storageConfig.CommandText;
            // Checked only when the saved command is exactly "bulk". Setting Checked can raise
            // CheckedChanged, which rebuilds the command again.
            this.chkBulkInsert.Checked = this._storageConfig.CommandText == BulkInsertCommand;
            // Stored field ids are integers and are cast back to TemplateType.
            this._selectedFields = (from x in standaloneAggregatorConfig.Storage.Fields select (TemplateType) x).ToList<TemplateType>();
            // Removes template file names added by a previous refresh so they are not listed
            // twice. ToList copies them first because Items cannot change while it is being
            // enumerated.
            foreach (string templateFile in ((from itm in this.cbFieldsSet.Items.OfType<string>() where itm.EndsWith(".xml") select itm)).ToList<string>())
            {
                this.cbFieldsSet.Items.Remove(templateFile);
            }
            try
            {
                // Adds each XML template in the templates folder after the built-in presets. If
                // the folder cannot be read, the error is ignored and only the built-in presets
                // remain.
                this.cbFieldsSet.Items.AddRange((from x in Directory.GetFiles(FlowReader.TemplatesConfigurationPath, "*.xml") select Path.GetFileName(x)).ToArray<object>());
            }
            catch
            {
            }
            // The saved preset index is applied after the template files are added so an index
            // pointing to a template file can be selected. If that file no longer exists, the
            // index is out of range and index 0 is selected instead.
            this.cbFieldsSet.SelectedIndex = this._storageConfig.PresetType < this.cbFieldsSet.Items.Count ? this._storageConfig.PresetType : 0;
            // Displays every known field. Check states come from the _selectedFields set above.
            this.olvSavedFields.SetObjects(this._allFields);
            // Clears the flag that the change events above set while the controls were being
            // filled.
            this._isDirty = false;
        }

        /// <summary>
        /// Reads both configurations fresh from disk, copies the controls into _storageConfig and
        /// writes the result back.
        /// </summary>
        private void Save()
        {
            FlowCollectorConfig config = ConfigurationController.ReadConfiguration();
            StandaloneAggregatorConfiguration standaloneAggregatorConfig = ConfigurationController.ReadStandaloneAggregatorConfig();
            this._storageConfig.Type = (StorageType) this.cbStorageType.SelectedIndex;
            // Stores the preset index. RefreshList restores it, or falls back to 0 if it is out of
            // range.
            this._storageConfig.PresetType = this.cbFieldsSet.SelectedIndex;
            switch (this._storageConfig.Type)
            {
                case StorageType.MsSql:
                {
                    SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
                    try
                    {
                        // Starts from the saved string so that connection keywords not shown in
                        // the UI keep their values. If the saved string does not parse, the error
                        // is ignored and the builder starts empty.
                        builder.ConnectionString = this._storageConfig.ConnectionString;
                    }
                    catch
                    {
                    }
                    builder.DataSource = this.txMsSqlServer.Text;
                    builder.UserID = this.txMsSqlLogin.Text;
                    builder.Password = this.txMsSqlPwd.Text;
                    builder.InitialCatalog = this.txMsSqlDatabase.Text;
                    // A blank login switches to Windows integrated security, the same rule
                    // GetMSSqlConnectionString uses.
                    builder.IntegratedSecurity = builder.UserID.IsNullOrWhitespace();
                    this._storageConfig.TargetTableName = this.txMsSqlTableName.Text;
                    this._storageConfig.ConnectionString = builder.ConnectionString;
                    break;
                }
                case StorageType.MySql:
                {
                    MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder();
                    try
                    {
                        builder.ConnectionString = this._storageConfig.ConnectionString;
                    }
                    catch
                    {
                    }
                    builder.Server = this.txMySqlServer.Text;
                    builder.Port = (uint) this.numMySqlPort.Value;
                    builder.UserID = this.txMySqlLogin.Text;
                    builder.Password = this.txMySqlPwd.Text;
                    builder.Database = this.txMySqlDatabase.Text;
                    this._storageConfig.TargetTableName = this.txMySqlTableName.Text;
                    this._storageConfig.ConnectionString = builder.ConnectionString;
                    break;
                }
                case StorageType.TextFile:
                    this._storageConfig.ConnectionString = this.txTxtFileName.Text;
                    this._storageConfig.ColumnDelimiter = this.txTxtFileSeparator.Text;
                    break;
            }
            this._storageConfig.CommandText = this.txInsertCommand.Text;
            try
            {
                // Keeps only selected types that exist in _allFields and stores them as integers.
                // If this throws, Fields keeps its previous value.
                this._storageConfig.Fields = ((from x in this._selectedFields
                                               where this._allFields.Any<AggregateTemplateItem>(y => y.FlowField == x)
                                               select x).Select<TemplateType, int>(itm => (int)itm)).ToList<int>();
            }
            catch
            {
            }
            // The storage settings travel as XML inside AggregatorSpecialOptions of the main
            // configuration, so the whole standalone configuration is serialized again.
            standaloneAggregatorConfig.Storage = this._storageConfig;
            config.AggregatorSpecialOptions = Serializer.ToXml<StandaloneAggregatorConfiguration>(standaloneAggregatorConfig);
            ConfigurationController.SaveConfiguration(config);
            // Signals the service after the configuration is written to disk.
            ConfigurationController.SendServiceSignal();
            this._isDirty = false;
        }

        private void SaveState()
        {
            // Saves the list view's column order, which RestoreState reads back.
            ListViewState.SaveOrder(this.olvSavedFields, "");
        }

        /// <summary>
        /// Order matters: _allFields must be loaded before RefreshList and SetObjects use it. Any
        /// exception is shown to the user, and the method still returns true.
        /// </summary>
        bool IManagementApplet.Show(string key)
        {
            try
            {
                this._host.AddButton("SEP", string.Empty, ManagementButtonTypeEnum.Splitter);
                this._host.AddButton("SAVE", FlowCollector.Applets.SaveSettings, ManagementButtonTypeEnum.ButtonText);
                this._allFields = FlowFields.GetAllFields().ToList<AggregateTemplateItem>();
                this.RefreshList();
                this.RestoreState();
            }
            catch (Exception exception)
            {
                GlobalErrorHandler.ShowExceptionMessage(exception, null);
            }
            return true;
        }

        public bool StartSearch(string searchText)
        {
            // Filters the field list by the search text, using ListViewFiltering.TimedFilter.
            ListViewFiltering.TimedFilter(this.olvSavedFields, searchText);
            return true;
        }

        bool IManagementApplet.ToolbarPressed(string Key)
        {
            // Keys are upper-cased, so matching ignores case. Unknown keys return false so the
            // host can handle them.
            switch (Key.ToUpper())
            {
                case "REFRESH":
                    // Rereads the configuration without asking, which discards unsaved edits.
                    this.RefreshList();
                    break;

                case "SAVE":
                    this.Save();
                    break;

                default:
                    return false;
            }
            return true;
        }

        private void RestoreState()
        {
            try
            {
                string pref = string.Empty;
                // Restores the column order saved by SaveState. Any failure is ignored and the
                // designer order stays.
                ListViewState.RestoreOrder(this.olvSavedFields, ref pref);
            }
            catch
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. It loads texts and positions from resources and wires every event
        /// handler used below. cbFieldsSet gets eight built-in entries that match cases 0 to 7 of
        /// cbFieldsSet_SelectedValueChanged, and cbStorageType gets three entries in StorageType
        /// order. olvcDbColumn is in AllColumns but not in Columns and is marked invisible, so it
        /// is hidden until the user turns it on.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StorageEdit));
            this.label20 = new Label();
            this.cbFieldsSet = new ComboBox();
            this.olvSavedFields = new ObjectListView();
            this.colChecked = new OLVColumn();
            this.olvcName = new OLVColumn();
            this.olvcVersion = new OLVColumn();
            this.colDescription = new OLVColumn();
            this.olvcField = new OLVColumn();
            this.olvcDbColumn = new OLVColumn();
            this.btTextConnection = new Button();
            this.btSetClearParams = new LinkLabel();
            this.label11 = new Label();
            this.lCommand = new Label();
            this.cbStorageType = new ComboBox();
            this.label4 = new Label();
            this.pnlMsSql = new GroupBox();
            this.chkBulkInsert = new CheckBox();
            this.btMsSqlCreateDatabase = new Button();
            this.label9 = new Label();
            this.txMsSqlTableName = new TextBox();
            this.btMsSqlCreateTable = new Button();
            this.txMsSqlPwd = new TextBox();
            this.txMsSqlLogin = new TextBox();
            this.txMsSqlDatabase = new TextBox();
            this.txMsSqlServer = new TextBox();
            this.label13 = new Label();
            this.label14 = new Label();
            this.label15 = new Label();
            this.label16 = new Label();
            this.grMySql = new GroupBox();
            this.txMySqlTableName = new TextBox();
            this.btMySqlCreateTable = new Button();
            this.label12 = new Label();
            this.btMySqlCreateDatabase = new Button();
            this.numMySqlPort = new NumericUpDown();
            this.label10 = new Label();
            this.txMySqlPwd = new TextBox();
            this.txMySqlLogin = new TextBox();
            this.txMySqlDatabase = new TextBox();
            this.txMySqlServer = new TextBox();
            this.label8 = new Label();
            this.label7 = new Label();
            this.label6 = new Label();
            this.label5 = new Label();
            this.grFile = new GroupBox();
            this.btSelectFileStorage = new Button();
            this.numMaxStorageFileSize = new NumericUpDown();
            this.label19 = new Label();
            this.label17 = new Label();
            this.txTxtFileSeparator = new TextBox();
            this.lbFileHelp = new Label();
            this.txTxtFileName = new TextBox();
            this.label18 = new Label();
            this.txInsertCommand = new TextBox();
            ((ISupportInitialize) this.olvSavedFields).BeginInit();
            this.pnlMsSql.SuspendLayout();
            this.grMySql.SuspendLayout();
            ((ISupportInitialize) this.numMySqlPort).BeginInit();
            this.grFile.SuspendLayout();
            ((ISupportInitialize) this.numMaxStorageFileSize).BeginInit();
            base.SuspendLayout();
            resources.ApplyResources(this.label20, "label20");
            this.label20.Name = "label20";
            resources.ApplyResources(this.cbFieldsSet, "cbFieldsSet");
            this.cbFieldsSet.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbFieldsSet.FormattingEnabled = true;
            this.cbFieldsSet.Items.AddRange(new object[] { resources.GetString("cbFieldsSet.Items"), resources.GetString("cbFieldsSet.Items1"), resources.GetString("cbFieldsSet.Items2"), resources.GetString("cbFieldsSet.Items3"), resources.GetString("cbFieldsSet.Items4"), resources.GetString("cbFieldsSet.Items5"), resources.GetString("cbFieldsSet.Items6"), resources.GetString("cbFieldsSet.Items7") });
            this.cbFieldsSet.Name = "cbFieldsSet";
            this.cbFieldsSet.SelectedValueChanged += new EventHandler(this.cbFieldsSet_SelectedValueChanged);
            this.olvSavedFields.AllColumns.Add(this.colChecked);
            this.olvSavedFields.AllColumns.Add(this.olvcName);
            this.olvSavedFields.AllColumns.Add(this.olvcVersion);
            this.olvSavedFields.AllColumns.Add(this.colDescription);
            this.olvSavedFields.AllColumns.Add(this.olvcField);
            this.olvSavedFields.AllColumns.Add(this.olvcDbColumn);
            this.olvSavedFields.AllowColumnReorder = true;
            resources.ApplyResources(this.olvSavedFields, "olvSavedFields");
            this.olvSavedFields.CheckBoxes = true;
            this.olvSavedFields.Columns.AddRange(new ColumnHeader[] { this.colChecked, this.olvcName, this.olvcVersion, this.colDescription, this.olvcField });
            this.olvSavedFields.Cursor = Cursors.Default;
            this.olvSavedFields.FullRowSelect = true;
            this.olvSavedFields.HideSelection = false;
            this.olvSavedFields.IncludeHiddenColumnsInDataTransfer = true;
            this.olvSavedFields.MultiSelect = false;
            this.olvSavedFields.Name = "olvSavedFields";
            this.olvSavedFields.RenderNonEditableCheckboxesAsDisabled = true;
            this.olvSavedFields.ShowCommandMenuOnRightClick = true;
            this.olvSavedFields.ShowItemCountOnGroups = true;
            this.olvSavedFields.SortGroupItemsByPrimaryColumn = false;
            this.olvSavedFields.UseCompatibleStateImageBehavior = false;
            this.olvSavedFields.UseExplorerTheme = true;
            this.olvSavedFields.UseFiltering = true;
            this.olvSavedFields.View = View.Details;
            this.colChecked.CheckBoxes = true;
            this.colChecked.MaximumWidth = 0x19;
            this.colChecked.MinimumWidth = 0x19;
            resources.ApplyResources(this.colChecked, "colChecked");
            this.olvcName.AspectName = "DisplayName";
            resources.ApplyResources(this.olvcName, "olvcName");
            this.olvcName.UseInitialLetterForGroup = true;
            this.olvcVersion.AspectName = "Version";
            resources.ApplyResources(this.olvcVersion, "olvcVersion");
            this.colDescription.AspectName = "Description";
            resources.ApplyResources(this.colDescription, "colDescription");
            this.colDescription.UseInitialLetterForGroup = true;
            this.olvcField.AspectName = "FlowFieldType";
            resources.ApplyResources(this.olvcField, "olvcField");
            this.olvcField.Groupable = false;
            this.olvcField.UseInitialLetterForGroup = true;
            this.olvcDbColumn.AspectName = "TargetColumn";
            resources.ApplyResources(this.olvcDbColumn, "olvcDbColumn");
            this.olvcDbColumn.FillsFreeSpace = true;
            this.olvcDbColumn.Hyperlink = true;
            this.olvcDbColumn.IsVisible = false;
            this.olvcDbColumn.UseInitialLetterForGroup = true;
            resources.ApplyResources(this.btTextConnection, "btTextConnection");
            this.btTextConnection.Name = "btTextConnection";
            this.btTextConnection.UseVisualStyleBackColor = true;
            this.btTextConnection.Click += new EventHandler(this.btTextConnection_Click);
            resources.ApplyResources(this.btSetClearParams, "btSetClearParams");
            this.btSetClearParams.Name = "btSetClearParams";
            this.btSetClearParams.TabStop = true;
            this.btSetClearParams.LinkClicked += new LinkLabelLinkClickedEventHandler(this.btSetClearParams_LinkClicked);
            resources.ApplyResources(this.label11, "label11");
            this.label11.Name = "label11";
            resources.ApplyResources(this.lCommand, "lCommand");
            this.lCommand.Name = "lCommand";
            resources.ApplyResources(this.cbStorageType, "cbStorageType");
            this.cbStorageType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbStorageType.FormattingEnabled = true;
            this.cbStorageType.Items.AddRange(new object[] { resources.GetString("cbStorageType.Items"), resources.GetString("cbStorageType.Items1"), resources.GetString("cbStorageType.Items2") });
            this.cbStorageType.Name = "cbStorageType";
            this.cbStorageType.SelectedIndexChanged += new EventHandler(this.cbStorageType_SelectedIndexChanged);
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            resources.ApplyResources(this.pnlMsSql, "pnlMsSql");
            this.pnlMsSql.Controls.Add(this.chkBulkInsert);
            this.pnlMsSql.Controls.Add(this.btMsSqlCreateDatabase);
            this.pnlMsSql.Controls.Add(this.label9);
            this.pnlMsSql.Controls.Add(this.txMsSqlTableName);
            this.pnlMsSql.Controls.Add(this.btMsSqlCreateTable);
            this.pnlMsSql.Controls.Add(this.txMsSqlPwd);
            this.pnlMsSql.Controls.Add(this.txMsSqlLogin);
            this.pnlMsSql.Controls.Add(this.txMsSqlDatabase);
            this.pnlMsSql.Controls.Add(this.txMsSqlServer);
            this.pnlMsSql.Controls.Add(this.label13);
            this.pnlMsSql.Controls.Add(this.label14);
            this.pnlMsSql.Controls.Add(this.label15);
            this.pnlMsSql.Controls.Add(this.label16);
            this.pnlMsSql.Name = "pnlMsSql";
            this.pnlMsSql.TabStop = false;
            resources.ApplyResources(this.chkBulkInsert, "chkBulkInsert");
            this.chkBulkInsert.Name = "chkBulkInsert";
            this.chkBulkInsert.UseVisualStyleBackColor = true;
            this.chkBulkInsert.CheckedChanged += new EventHandler(this.chkBulkInsert_CheckedChanged);
            resources.ApplyResources(this.btMsSqlCreateDatabase, "btMsSqlCreateDatabase");
            this.btMsSqlCreateDatabase.Name = "btMsSqlCreateDatabase";
            this.btMsSqlCreateDatabase.UseVisualStyleBackColor = true;
            this.btMsSqlCreateDatabase.Click += new EventHandler(this.btMsSqlCreateDatabase_Click);
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            resources.ApplyResources(this.txMsSqlTableName, "txMsSqlTableName");
            this.txMsSqlTableName.Name = "txMsSqlTableName";
            this.txMsSqlTableName.TextChanged += new EventHandler(this.txMsSqlTableName_TextChanged);
            resources.ApplyResources(this.btMsSqlCreateTable, "btMsSqlCreateTable");
            this.btMsSqlCreateTable.Name = "btMsSqlCreateTable";
            this.btMsSqlCreateTable.UseVisualStyleBackColor = true;
            this.btMsSqlCreateTable.Click += new EventHandler(this.btMsSqlCreateTable_Click);
            resources.ApplyResources(this.txMsSqlPwd, "txMsSqlPwd");
            this.txMsSqlPwd.Name = "txMsSqlPwd";
            this.txMsSqlPwd.UseSystemPasswordChar = true;
            this.txMsSqlPwd.TextChanged += new EventHandler(this.txMsSqlPwd_TextChanged);
            resources.ApplyResources(this.txMsSqlLogin, "txMsSqlLogin");
            this.txMsSqlLogin.Name = "txMsSqlLogin";
            this.txMsSqlLogin.TextChanged += new EventHandler(this.txMsSqlLogin_TextChanged);
            resources.ApplyResources(this.txMsSqlDatabase, "txMsSqlDatabase");
            this.txMsSqlDatabase.Name = "txMsSqlDatabase";
            this.txMsSqlDatabase.TextChanged += new EventHandler(this.txMsSqlDatabase_TextChanged);
            resources.ApplyResources(this.txMsSqlServer, "txMsSqlServer");
            this.txMsSqlServer.Name = "txMsSqlServer";
            this.txMsSqlServer.TextChanged += new EventHandler(this.txMsSqlServer_TextChanged);
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            resources.ApplyResources(this.label15, "label15");
            this.label15.Name = "label15";
            resources.ApplyResources(this.label16, "label16");
            this.label16.Name = "label16";
            resources.ApplyResources(this.grMySql, "grMySql");
            this.grMySql.Controls.Add(this.txMySqlTableName);
            this.grMySql.Controls.Add(this.btMySqlCreateTable);
            this.grMySql.Controls.Add(this.label12);
            this.grMySql.Controls.Add(this.btMySqlCreateDatabase);
            this.grMySql.Controls.Add(this.numMySqlPort);
            this.grMySql.Controls.Add(this.label10);
            this.grMySql.Controls.Add(this.txMySqlPwd);
            this.grMySql.Controls.Add(this.txMySqlLogin);
            this.grMySql.Controls.Add(this.txMySqlDatabase);
            this.grMySql.Controls.Add(this.txMySqlServer);
            this.grMySql.Controls.Add(this.label8);
            this.grMySql.Controls.Add(this.label7);
            this.grMySql.Controls.Add(this.label6);
            this.grMySql.Controls.Add(this.label5);
            this.grMySql.Name = "grMySql";
            this.grMySql.TabStop = false;
            resources.ApplyResources(this.txMySqlTableName, "txMySqlTableName");
            this.txMySqlTableName.Name = "txMySqlTableName";
            this.txMySqlTableName.TextChanged += new EventHandler(this.txMySqlTableName_TextChanged);
            resources.ApplyResources(this.btMySqlCreateTable, "btMySqlCreateTable");
            this.btMySqlCreateTable.Name = "btMySqlCreateTable";
            this.btMySqlCreateTable.UseVisualStyleBackColor = true;
            this.btMySqlCreateTable.Click += new EventHandler(this.btMySqlCreateTable_Click);
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            resources.ApplyResources(this.btMySqlCreateDatabase, "btMySqlCreateDatabase");
            this.btMySqlCreateDatabase.Name = "btMySqlCreateDatabase";
            this.btMySqlCreateDatabase.UseVisualStyleBackColor = true;
            this.btMySqlCreateDatabase.Click += new EventHandler(this.btMySqlCreateDatabase_Click);
            resources.ApplyResources(this.numMySqlPort, "numMySqlPort");
            this.numMySqlPort.Maximum = new decimal(new int[] { 0xffff, 0, 0, 0 });
            this.numMySqlPort.Name = "numMySqlPort";
            this.numMySqlPort.Value = new decimal(new int[] { 0xcea, 0, 0, 0 });
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            resources.ApplyResources(this.txMySqlPwd, "txMySqlPwd");
            this.txMySqlPwd.Name = "txMySqlPwd";
            this.txMySqlPwd.UseSystemPasswordChar = true;
            this.txMySqlPwd.TextChanged += new EventHandler(this.txMySqlPwd_TextChanged);
            resources.ApplyResources(this.txMySqlLogin, "txMySqlLogin");
            this.txMySqlLogin.Name = "txMySqlLogin";
            this.txMySqlLogin.TextChanged += new EventHandler(this.txMySqlLogin_TextChanged);
            resources.ApplyResources(this.txMySqlDatabase, "txMySqlDatabase");
            this.txMySqlDatabase.Name = "txMySqlDatabase";
            this.txMySqlDatabase.TextChanged += new EventHandler(this.txMySqlDatabase_TextChanged);
            resources.ApplyResources(this.txMySqlServer, "txMySqlServer");
            this.txMySqlServer.Name = "txMySqlServer";
            this.txMySqlServer.TextChanged += new EventHandler(this.txMySqlServer_TextChanged);
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            resources.ApplyResources(this.grFile, "grFile");
            this.grFile.Controls.Add(this.btSelectFileStorage);
            this.grFile.Controls.Add(this.numMaxStorageFileSize);
            this.grFile.Controls.Add(this.label19);
            this.grFile.Controls.Add(this.label17);
            this.grFile.Controls.Add(this.txTxtFileSeparator);
            this.grFile.Controls.Add(this.lbFileHelp);
            this.grFile.Controls.Add(this.txTxtFileName);
            this.grFile.Controls.Add(this.label18);
            this.grFile.Name = "grFile";
            this.grFile.TabStop = false;
            resources.ApplyResources(this.btSelectFileStorage, "btSelectFileStorage");
            this.btSelectFileStorage.Name = "btSelectFileStorage";
            this.btSelectFileStorage.UseVisualStyleBackColor = true;
            this.btSelectFileStorage.Click += new EventHandler(this.btSelectFileStorage_Click);
            resources.ApplyResources(this.numMaxStorageFileSize, "numMaxStorageFileSize");
            this.numMaxStorageFileSize.Name = "numMaxStorageFileSize";
            this.numMaxStorageFileSize.Value = new decimal(new int[] { 12, 0, 0, 0 });
            resources.ApplyResources(this.label19, "label19");
            this.label19.Name = "label19";
            resources.ApplyResources(this.label17, "label17");
            this.label17.Name = "label17";
            resources.ApplyResources(this.txTxtFileSeparator, "txTxtFileSeparator");
            this.txTxtFileSeparator.Name = "txTxtFileSeparator";
            this.txTxtFileSeparator.TextChanged += new EventHandler(this.txTxtFileSeparator_TextChanged);
            resources.ApplyResources(this.lbFileHelp, "lbFileHelp");
            this.lbFileHelp.Name = "lbFileHelp";
            resources.ApplyResources(this.txTxtFileName, "txTxtFileName");
            this.txTxtFileName.Name = "txTxtFileName";
            this.txTxtFileName.TextChanged += new EventHandler(this.txTxtFileName_TextChanged);
            resources.ApplyResources(this.label18, "label18");
            this.label18.Name = "label18";
            resources.ApplyResources(this.txInsertCommand, "txInsertCommand");
            this.txInsertCommand.Name = "txInsertCommand";
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            base.Controls.Add(this.grFile);
            base.Controls.Add(this.cbStorageType);
            base.Controls.Add(this.txInsertCommand);
            base.Controls.Add(this.label20);
            base.Controls.Add(this.cbFieldsSet);
            base.Controls.Add(this.btTextConnection);
            base.Controls.Add(this.olvSavedFields);
            base.Controls.Add(this.btSetClearParams);
            base.Controls.Add(this.label11);
            base.Controls.Add(this.lCommand);
            base.Controls.Add(this.label4);
            base.Controls.Add(this.grMySql);
            base.Controls.Add(this.pnlMsSql);
            base.Name = "StorageEdit";
            ((ISupportInitialize) this.olvSavedFields).EndInit();
            this.pnlMsSql.ResumeLayout(false);
            this.pnlMsSql.PerformLayout();
            this.grMySql.ResumeLayout(false);
            this.grMySql.PerformLayout();
            ((ISupportInitialize) this.numMySqlPort).EndInit();
            this.grFile.ResumeLayout(false);
            this.grFile.PerformLayout();
            ((ISupportInitialize) this.numMaxStorageFileSize).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Shows only the settings group for the chosen type. The default branch covers the text
        /// file type and also an index of -1.
        /// </summary>
        private void cbStorageType_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.grMySql.Hide();
            this.pnlMsSql.Hide();
            this.grFile.Hide();
            // The test button stays visible for every type.
            this.btTextConnection.Show();
            switch (((StorageType) this.cbStorageType.SelectedIndex))
            {
                case StorageType.MsSql:
                    this.pnlMsSql.Show();
                    break;

                case StorageType.MySql:
                    this.grMySql.Show();
                    break;

                default:
                    this.grFile.Show();
                    break;
            }
            // The command syntax depends on the type, so it is regenerated.
            this.BuildInsertCommandText();
        }

        private void btTextConnection_Click(object sender, EventArgs e)
        {
            base.Cursor = Cursors.WaitCursor;
            try
            {
                // Any exception from the test, including a validation error, is shown as a
                // cannot-connect message. For the text file type TestConnection returns without
                // doing anything, and the success message appears.
                this.TestConnection();
                MessageBox.Show(FlowCollector.Applets.ConnectionSuccessfullyVerified, Application.ProductName);
            }
            catch (Exception exception)
            {
                MessageBox.Show(string.Format(FlowCollector.Applets.CannotConnect, exception.Message), Application.ProductName);
            }
            // Restores the cursor set at the start of the method.
            base.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Dispatches on the selected storage type. The text file type is not tested.
        /// </summary>
        private void TestConnection()
        {
            switch (((StorageType) this.cbStorageType.SelectedIndex))
            {
                case StorageType.MsSql:
                    this.TestMsSqlConnection();
                    return;

                case StorageType.MySql:
                    this.TestMySqlConnection();
                    return;
            }
        }

        private void TestMsSqlConnection()
        {
            // Blank server or database names throw InvalidDataException before any connection
            // attempt; the caller shows the message.
            if (this.txMsSqlServer.Text.IsNullOrWhitespace())
            {
                throw new InvalidDataException(Resources.TestConnectionNoServerName);
            }
            if (this.txMsSqlDatabase.Text.IsNullOrWhitespace())
            {
                throw new InvalidDataException(Resources.TestConnectionNoDatabaseName);
            }
            // Opening the connection is the whole test. The using block closes the connection
            // again.
            using (SqlConnection connection = new SqlConnection(this.GetMSSqlConnectionString(this.txMsSqlDatabase.Text)))
            {
                connection.Open();
            }
        }

        private void TestMySqlConnection()
        {
            if (this.txMySqlServer.Text.IsNullOrWhitespace())
            {
                throw new InvalidDataException(Resources.TestConnectionNoServerName);
            }
            if (this.txMySqlDatabase.Text.IsNullOrWhitespace())
            {
                throw new InvalidDataException(Resources.TestConnectionNoDatabaseName);
            }
            using (MySqlConnection connection = new MySqlConnection(this.GetMySqlConnectionString(this.txMySqlDatabase.Text)))
            {
                connection.Open();
            }
        }

        /// <summary>
        /// Builds a MySQL connection string from the current UI values, not from the saved
        /// settings.
        /// </summary>
        private string GetMySqlConnectionString(string DatabaseName)
        {
            MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder {
                Server = this.txMySqlServer.Text,
                Port = (uint) this.numMySqlPort.Value
            };
            // A blank name leaves Database unset, giving a server-level connection.
            // CreateDatabaseStorage relies on this.
            if (!DatabaseName.IsNullOrWhitespace())
            {
                builder.Database = DatabaseName;
            }
            builder.UserID = this.txMySqlLogin.Text;
            builder.Password = this.txMySqlPwd.Text;
            return builder.ConnectionString;
        }

        /// <summary>
        /// Builds an MS SQL connection string from the current UI values. CreateDatabaseStorage
        /// passes an empty database name so the connection does not target the database it is about
        /// to create.
        /// </summary>
        private string GetMSSqlConnectionString(string DatabaseName)
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder {
                DataSource = this.txMsSqlServer.Text,
                InitialCatalog = DatabaseName
            };
            // A blank login selects integrated security; otherwise the login and password are
            // used.
            if (this.txMsSqlLogin.Text.IsNullOrWhitespace())
            {
                builder.IntegratedSecurity = true;
            }
            else
            {
                builder.UserID = this.txMsSqlLogin.Text;
                builder.Password = this.txMsSqlPwd.Text;
            }
            return builder.ConnectionString;
        }

        /// <summary>
        /// Generates the insert command from the storage type and _selectedFields and writes it to
        /// txInsertCommand. For example, with MS SQL, table flows and two fields whose target
        /// columns are SrcIp and DstIp, the result is INSERT INTO flows (SrcIp, DstIp) VALUES
        /// ($SrcIp, $DstIp).
        /// </summary>
        private void BuildInsertCommandText()
        {
            string commandText = string.Empty;
            string separator = ", ";
            // If no storage type is selected, no case matches, commandText stays empty and the
            // result is an empty command.
            switch (((StorageType) this.cbStorageType.SelectedIndex))
            {
                case StorageType.MsSql:
                    if (!this.chkBulkInsert.Checked)
                    {
                        commandText = $"INSERT INTO {this.txMsSqlTableName.Text} ({"@columns@"}) VALUES ({"@values@"})";
                    }
                    else
                    {
                        // With bulk insert checked, the command is just the marker "bulk", and the
                        // column list is not built.
                        this.txInsertCommand.Text = BulkInsertCommand;
                        this._isDirty = true;
                        return;
                    }
                    break;

                case StorageType.MySql:
                    commandText = $"INSERT INTO {this.txMySqlTableName.Text} ({"@columns@"}) VALUES ({"@values@"})";
                    break;

                case StorageType.TextFile:
                    // A text file has no SQL statement, only the values joined by the file
                    // separator. With separator ";" the result is $SrcIp;$DstIp.
                    commandText = "@values@";
                    separator = this.txTxtFileSeparator.Text;
                    break;
            }
            List<string> columns = new List<string>();
            List<string> values = new List<string>();
            foreach (TemplateType type in this._selectedFields)
            {
                try
                {
                    // Looks each selected type up in _allFields. Types for which IndexOf returns
                    // -1 are skipped, and a failing lookup is ignored.
                    int index = this._allFields.IndexOf(new AggregateTemplateItem(type));
                    if (index >= 0)
                    {
                        AggregateTemplateItem item = this._allFields[index];
                        string targetColumn = item.TargetColumn;
                        // The column name falls back to the enum name of the flow field when no
                        // target column is set.
                        columns.Add(targetColumn.IsNullOrWhitespace() ? item.FlowField.ToString() : targetColumn);
                        values.Add("$" + targetColumn);
                    }
                }
                catch
                {
                }
            }
            // Substitutes the placeholder tokens in the template chosen above with the joined
            // column and value lists.
            commandText = commandText.Replace("@columns@", string.Join(separator, columns.ToArray())).Replace("@values@", string.Join(separator, values.ToArray()));
            this.txInsertCommand.Text = commandText;
            this._isDirty = true;
        }

        /// <summary>
        /// Applies a field preset. Index 0 keeps the current selection; indexes 1 to 7 are fixed
        /// sets; any higher index is a template XML file name added by RefreshList. Any exception
        /// leaves the selection and list unchanged.
        /// </summary>
        private void cbFieldsSet_SelectedValueChanged(object sender, EventArgs e)
        {
            try
            {
                switch (this.cbFieldsSet.SelectedIndex)
                {
                    case 0:
                        break;

                    case 1:
                        this._selectedFields = new List<TemplateType> { TemplateType.IPV4_SRC_ADDR, TemplateType.IPV4_DST_ADDR, TemplateType.L4_SRC_PORT, TemplateType.L4_DST_PORT, TemplateType.IPV4_NEXT_HOP, TemplateType.OUT_PKTS, TemplateType.OUT_BYTES, TemplateType.PROTOCOL, TemplateType.SRC_TOS, TemplateType.RecordCollected, TemplateType.EXPORTER_IP_V4_ADDRESS };
                        break;

                    case 2:
                    case 3:
                        // Presets 2 and 3 select the same fields, which add the IN packet and byte
                        // counters to preset 1.
                        this._selectedFields = new List<TemplateType> { TemplateType.IPV4_SRC_ADDR, TemplateType.IPV4_DST_ADDR, TemplateType.L4_SRC_PORT, TemplateType.L4_DST_PORT, TemplateType.IPV4_NEXT_HOP, TemplateType.OUT_PKTS, TemplateType.IN_PKTS, TemplateType.OUT_BYTES, TemplateType.IN_BYTES, TemplateType.PROTOCOL, TemplateType.SRC_TOS, TemplateType.RecordCollected, TemplateType.EXPORTER_IP_V4_ADDRESS };
                        break;

                    case 4:
                        // Starts from the collection time and exporter address entries, then adds
                        // each TemplateV5Fields value cast to TemplateType by its numeric value,
                        // skipping ones already present.
                        this._selectedFields = new List<TemplateType> { TemplateType.RecordCollected, TemplateType.EXPORTER_IP_V4_ADDRESS, TemplateType.EXPORTER_IP_V6_ADDRESS };
                        foreach (object current in Enum.GetValues(typeof(TemplateV5Fields)))
                        {
                            if (!this._selectedFields.Contains((TemplateType) current))
                            {
                                this._selectedFields.Add((TemplateType) current);
                            }
                        }
                        break;

                    case 5:
                        this._selectedFields = new List<TemplateType> { TemplateType.RecordCollected, TemplateType.EXPORTER_IP_V4_ADDRESS, TemplateType.EXPORTER_IP_V6_ADDRESS };
                        // Enum.GetValues returns values in ascending order, so the loop adds every
                        // TemplateType value in order and stops at the first one of 128 or more.
                        foreach (TemplateType type in Enum.GetValues(typeof(TemplateType)))
                        {
                            if ((int) type >= 128)
                            {
                                break;
                            }
                            this._selectedFields.Add(type);
                        }
                        break;

                    case 6:
                        // Selects every TemplateType value.
                        this._selectedFields = new List<TemplateType>();
                        foreach (TemplateType item in Enum.GetValues(typeof(TemplateType)))
                        {
                            this._selectedFields.Add(item);
                        }
                        break;

                    case 7:
                        this._selectedFields = new List<TemplateType> { TemplateType.RecordCollected, TemplateType.EXPORTER_IP_V4_ADDRESS, TemplateType.EXPORTER_IP_V6_ADDRESS };
                        // Same pattern as case 4, using the TemplateSFlowFields values.
                        foreach (object field in Enum.GetValues(typeof(TemplateSFlowFields)).Cast<object>().Where<object>(itm => !this._selectedFields.Contains((TemplateType) itm)))
                        {
                            this._selectedFields.Add((TemplateType) field);
                        }
                        break;

                    default:
                        // The combo text is the file name; the file is read from the templates
                        // folder and its field types become the selection.
                        V9Template template = Serializer.FromXmlFile<V9Template>(new V9Template(), Path.Combine(FlowReader.TemplatesConfigurationPath, this.cbFieldsSet.Text));
                        this._selectedFields = (from x in template.fields select (TemplateType) x.Type).ToList<TemplateType>();
                        break;
                }
                // Rebuilds the rows so that the check states follow the new _selectedFields.
                this.olvSavedFields.BuildList();
                this.BuildInsertCommandText();
            }
            catch
            {
            }
        }

        private void btSetClearParams_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Unchecks every field. The preset combo keeps its current index.
            this._selectedFields.Clear();
            this.olvSavedFields.BuildList();
            this.BuildInsertCommandText();
        }

        /// <summary>
        /// Tests the connection, then opens the table-creation dialog with the current field lists.
        /// Any failure, from the test or the dialog, shows the same invalid-connection message.
        /// </summary>
        private void btMsSqlCreateTable_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                this.TestConnection();
                using (frmCreateTableDlg dlg = new frmCreateTableDlg(this.GetMSSqlConnectionString(this.txMsSqlDatabase.Text), StorageType.MsSql, this._selectedFields, this._allFields))
                {
                    dlg.TargetTable = this.txMsSqlTableName.Text;
                    if (dlg.ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                    // Copies back the table name chosen in the dialog, which also raises
                    // TextChanged.
                    this.txMsSqlTableName.Text = dlg.TargetTable;
                    this.BuildInsertCommandText();
                }
            }
            catch
            {
                MessageBox.Show(FlowCollector.Applets.CannotCreateTableInvalidConnection, Application.ProductName);
                return;
            }
        }

        private void btMsSqlCreateDatabase_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            // Uses the MS SQL database name box as the name of the database to create.
            this.CreateDatabaseStorage(this.txMsSqlDatabase.Text, StorageType.MsSql);
        }

        /// <summary>
        /// Creates the named database on the server given in the UI, connecting without selecting a
        /// database. A blank name only shows a prompt.
        /// </summary>
        private void CreateDatabaseStorage(string DatabaseName, StorageType Storage)
        {
            if (!DatabaseName.IsNullOrWhitespace())
            {
                try
                {
                    DbCommand cmd;
                    DbConnection connection;
                    switch (Storage)
                    {
                        case StorageType.MsSql:
                            connection = new SqlConnection(this.GetMSSqlConnectionString(string.Empty));
                            // Doubling "]" keeps the name inside the brackets, so a]b becomes
                            // [a]]b].
                            cmd = new SqlCommand($"CREATE DATABASE [{DatabaseName.Replace("]", "]]")}]", (SqlConnection) connection);
                            break;

                        case StorageType.MySql:
                            connection = new MySqlConnection(this.GetMySqlConnectionString(string.Empty));
                            // Doubling backticks does the same for MySQL, so a`b becomes `a``b`.
                            cmd = new MySqlCommand($"CREATE DATABASE `{DatabaseName.Replace("`", "``")}`", (MySqlConnection) connection);
                            break;

                        default:
                            // Any other storage type throws, and the general catch below shows it
                            // as a create failure.
                            throw new Exception();
                    }
                    // The using block disposes the connection after the command runs, including
                    // when the command throws.
                    using (connection)
                    {
                        connection.Open();
                        cmd.ExecuteNonQuery();
                    }
                    MessageBox.Show(string.Format(FlowCollector.Applets.DatabaseCreatedSuccessfully, DatabaseName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                catch (DbException exception)
                {
                    // Database errors and any other exceptions show the same create-failure
                    // message with the exception text.
                    MessageBox.Show(string.Format(FlowCollector.Applets.CannotCreateDatabase, exception.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                catch (Exception exception)
                {
                    MessageBox.Show(string.Format(FlowCollector.Applets.CannotCreateDatabase, exception.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
            }
            else
            {
                MessageBox.Show(FlowCollector.Applets.EnterDatabaseNameToCreate, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        private void btMySqlCreateDatabase_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            // Uses the MySQL database name box as the name of the database to create.
            this.CreateDatabaseStorage(this.txMySqlDatabase.Text, StorageType.MySql);
        }

        /// <summary>
        /// MySQL counterpart of btMsSqlCreateTable_Click, with the same test-first order and the
        /// same error message.
        /// </summary>
        private void btMySqlCreateTable_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                this.TestConnection();
                using (frmCreateTableDlg dlg = new frmCreateTableDlg(this.GetMySqlConnectionString(this.txMySqlDatabase.Text), StorageType.MySql, this._selectedFields, this._allFields))
                {
                    dlg.TargetTable = this.txMySqlTableName.Text;
                    if (dlg.ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                    this.txMySqlTableName.Text = dlg.TargetTable;
                    this.BuildInsertCommandText();
                }
            }
            catch
            {
                MessageBox.Show(FlowCollector.Applets.CannotCreateTableInvalidConnection, Application.ProductName);
                return;
            }
        }

        /// <summary>
        /// The table name is part of the command, so any edit regenerates it.
        /// </summary>
        private void txMsSqlTableName_TextChanged(object sender, EventArgs e)
        {
            this.BuildInsertCommandText();
        }

        private void txMySqlTableName_TextChanged(object sender, EventArgs e)
        {
            this.BuildInsertCommandText();
        }

        /// <summary>
        /// The separator joins text-file values, so any edit regenerates the command.
        /// </summary>
        private void txTxtFileSeparator_TextChanged(object sender, EventArgs e)
        {
            this.BuildInsertCommandText();
        }

        private void btSelectFileStorage_Click(object sender, EventArgs e)
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    // Setting the path raises txTxtFileName_TextChanged, which marks the control
                    // dirty.
                    this.txTxtFileName.Text = dialog.FileName;
                }
            }
        }

        /// <summary>
        /// These connection fields do not affect the command text, so their handlers only mark the
        /// control dirty.
        /// </summary>
        private void txMsSqlServer_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMsSqlLogin_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMsSqlPwd_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMsSqlDatabase_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txTxtFileName_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMySqlServer_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMySqlLogin_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMySqlPwd_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        private void txMySqlDatabase_TextChanged(object sender, EventArgs e)
        {
            this._isDirty = true;
        }

        /// <summary>
        /// Toggling bulk insert switches between the "bulk" marker and a generated INSERT
        /// statement.
        /// </summary>
        private void chkBulkInsert_CheckedChanged(object sender, EventArgs e)
        {
            this.BuildInsertCommandText();
        }
    }
}
