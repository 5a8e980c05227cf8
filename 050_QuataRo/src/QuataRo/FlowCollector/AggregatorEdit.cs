/*
 * A WinForms user control, hosted through IManagementApplet, that edits which flow fields make up
 * the standalone aggregator's key and the database flush interval. The host calls Init first. Show
 * then adds the toolbar buttons and loads both configurations through RefreshList, toolbar keys
 * route to RefreshList or Save, and Hide offers to save, removes the buttons and stores the list
 * layout. _selectedFields is the shared state: the check-state getter and the checkbox column read
 * it, and the check-state putter changes it. _isDirty is set when a checkbox is toggled and
 * cleared after a load or a completed save.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using global::FlowCollector.Applets;
using BrightIdeasSoftware;
using QuataRo.FlowCollector;
using global::FlowCollector.Aggregator.Standalone;
using QuataRo.FlowCollector.Protocols;
using QuataRo.Shared.Binary;
using QuataRo.Shared.Dialogs;
using QuataRo.Shared.Extensions;
using QuataRo.Shared.TableControl;


namespace QuataRo.FlowCollector
    {
    public partial class AggregatorEdit : UserControl, IManagementApplet
        {
        #region IManagementApplet Members

        /// <summary>
        /// Assigned only in Init; Show and Hide call it directly, so Init must run before either.
        /// </summary>
        private IManagementHost _host;
        /// <summary>
        /// Replaced as a whole in RefreshList; a row counts as checked exactly when its FlowField
        /// is in this list.
        /// </summary>
        private List<TemplateType> _selectedFields = new List<TemplateType>();
        private bool _isDirty;
        private string CurrentMenuKey;

        public void Init(IManagementHost host)
            {
            _host = host;
            }

        public bool ItemClick(string Key)
            {
            return true;
            }

        public bool PopupMenu(string Key)
            {
            CurrentMenuKey = Key;
            return true;
            }

        /// <summary>
        /// The key is upper-cased invariantly, so "save" or "Save" both run Save; false tells the
        /// host that any other key was not handled here.
        /// </summary>
        public bool ToolbarPressed(string Key)
            {
            switch (Key.ToUpperInvariant())
                {
                case "REFRESH":
                    RefreshList();
                    break;

                case "SAVE":
                    Save();
                    break;
                default:
                    return false;
                }
            return true;
            }

        public bool TreeAfterLabelEdit(string Key, ref int Cancel, string NewString)
            {
            return true;
            }

        public bool TreeBeforeLabelEdit(string Key, string Cancel)
            {
            return true;
            }

        //-----------------------------------------------------------------------------------
        public bool CanProcess(string Key)
            {
            // Unlike ToolbarPressed, this comparison is exact and case-sensitive.
            return Key == "AGGREGATOR";
            }

        //-----------------------------------------------------------------------------------
        public bool CanHide()
            {
            return true;
            }

        //-----------------------------------------------------------------------------------
        public bool Show(string key)
            {
            try
                {
                // The buttons are added before loading, so if RefreshList throws, the error is
                // shown, the buttons stay and Show still reports true.
                _host.AddButton("SEP", string.Empty, ManagementButtonTypeEnum.Splitter);
                _host.AddButton("SAVE", QuataRo.FlowCollector.Applets.SaveItem, ManagementButtonTypeEnum.ButtonText);

                RefreshList();
                }
            catch (Exception ex)
                {
                GlobalErrorHandler.ShowExceptionMessage(ex, null);
                }
            return true;
            }

        //-----------------------------------------------------------------------------------
        public bool Hide()
            {
            //-- Ask user if he wants to save
            if (_isDirty)
                {
                // Answering Yes runs Save; if Save rejects the interval, its error is shown and
                // Hide still goes on to remove the buttons.
                if (MessageBox.Show(QuataRo.FlowCollector.Applets.ConfigurationNotSavedQuestion, null, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                    Save();
                    }
                }
            _host.RemoveButton("SEP");
            _host.RemoveButton("SAVE");

            // Column order is stored on every hide, whether or not the user saved.
            SaveState();
            return false;
            }

        //-----------------------------------------------------------------------------------
        public bool IsSearchSupported()
            {
            return true;
            }

        //-----------------------------------------------------------------------------------
        public bool StartSearch(string searchText)
            {
            // Filtering takes effect because the designer enables UseFiltering on this list.
            ListViewFiltering.TimedFilter(AggregateFields, searchText);
            return true;
            }

        //-----------------------------------------------------------------------------------
        ///<summary>
        ///     Saves the ListView configuration to User Settings.
        ///</summary>
        private void SaveState()
            {
            ListViewState.SaveOrder(AggregateFields, string.Empty);
            }

        //-----------------------------------------------------------------------------------
        ///<summary>
        ///     Loads the configuration of the ListView from User Settings.
        ///</summary>
        private void RestoreState()
            {
            try
                {
                string appName = string.Empty;
                // Any failure while restoring is swallowed, leaving the column layout the designer
                // set up.
                ListViewState.RestoreOrder(AggregateFields, ref appName);
                }
            catch
                {
                }
            }

        #endregion

        
        //-----------------------------------------------------------------------------------
        public AggregatorEdit()
            {
            InitializeComponent();

            // The casts assume every row object is an AggregateTemplateItem.
            AggregateFields.BooleanCheckStateGetter = (rowObject) => _selectedFields.Contains(((AggregateTemplateItem)rowObject).FlowField);
            AggregateFields.BooleanCheckStatePutter = (rowObject, newValue) =>
                {
                if (newValue)
                    {
                    _selectedFields.Add(((AggregateTemplateItem)rowObject).FlowField);
                    }
                else
                    {
                    _selectedFields.Remove(((AggregateTemplateItem)rowObject).FlowField);
                    }
                // Any toggle marks the control dirty, even one that is toggled straight back.
                _isDirty = true;
                return newValue;
                };
            // The column's text mirrors the check state using the localized selected and
            // not-selected strings.
            colChecked.AspectGetter = delegate(object rowObject) {
                return _selectedFields.Contains(((AggregateTemplateItem)rowObject).FlowField) ? QuataRo.FlowCollector.Applets.ItemSelected : QuataRo.FlowCollector.Applets.ItemNotSelected;
            };

            ListViewState.LocalizeListView(AggregateFields, true);
            }

        private void RefreshList()
            {
            // Both configurations are read again on every refresh, so unsaved edits are discarded.
            IPCollector.FlowCollectorConfig cfg = ConfigurationController.ReadConfiguration();

            StandaloneAggregatorConfiguration aggCfg = ConfigurationController.ReadStandaloneAggregatorConfig();

            this.txtDatabaseSaveInterval.Text = cfg.DatabaseFlushInterval.ToString(CultureInfo.InvariantCulture);

            // Stored names go back to TemplateType via Enum.Parse; a name with no matching member
            // throws, which Show's handler reports.
            _selectedFields = aggCfg.AggregateKeyFields.Select(x => (TemplateType)Enum.Parse(typeof(TemplateType), x)).ToList();

            // The selection is assigned before the rows are set, so the check-state getter already
            // sees the loaded fields.
            AggregateFields.SetObjects(FlowFields.GetAllFields());

            RestoreState();
            // Cleared last because loading is not a user change.
            _isDirty = false;
            }

        private void Save()
            {
            // The full configuration is re-read so its other settings are kept when it is written
            // back.
            IPCollector.FlowCollectorConfig cfg = ConfigurationController.ReadConfiguration();

            StandaloneAggregatorConfiguration aggCfg = ConfigurationController.ReadStandaloneAggregatorConfig();
            // Enum names are stored, matching the Enum.Parse round trip in RefreshList.
            aggCfg.AggregateKeyFields = _selectedFields.Select(x => x.ToString()).ToList();
            // The aggregator settings travel as XML inside the main configuration and are saved
            // only with it.
            cfg.AggregatorSpecialOptions = aggCfg.ToXml();

            // Convert.ToInt32 uses the current culture and rejects empty or non-numeric text or
            // a value beyond Int32; the error is shown, nothing is saved or signalled and the dirty flag stays set.
            try
                {
                cfg.DatabaseFlushInterval = Convert.ToInt32(this.txtDatabaseSaveInterval.Text);
                }
            catch (FormatException ex)
                {
                GlobalErrorHandler.ShowExceptionMessage(ex, null);
                return;
                }
            catch (OverflowException ex)
                {
                GlobalErrorHandler.ShowExceptionMessage(ex, null);
                return;
                }

            ConfigurationController.SaveConfiguration(cfg);

            // The service is signalled only after the configuration has been written.
            ConfigurationController.SendServiceSignal();

            _isDirty = false;
            }

        void AggregateFields_SelectedIndexChanged(object sender, EventArgs e)
            {
            AggregateTemplateItem flow = AggregateFields.SelectedObject as AggregateTemplateItem;
            // MultiSelect is off, so at most one item is selected; with none selected the info
            // text is cleared.
            lbAggregationFieldInfo.Text = flow != null ? flow.Description : string.Empty;
            }
        }
    }
