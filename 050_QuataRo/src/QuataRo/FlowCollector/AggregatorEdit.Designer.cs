using BrightIdeasSoftware;

namespace QuataRo.FlowCollector
    {
    partial class AggregatorEdit
        {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
            {
            try
                {
                if (disposing)
                    {
                    if (components != null)
                        {
                        components.Dispose();
                        }
                    }
                }
            finally
                {
                base.Dispose(disposing);
                }
            }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
            {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AggregatorEdit));
            this.olvcAgVersion = new BrightIdeasSoftware.OLVColumn();
            this.olvcAgName = new BrightIdeasSoftware.OLVColumn();
            this.grAggrFieldInfo = new System.Windows.Forms.GroupBox();
            this.lbAggregationFieldInfo = new System.Windows.Forms.Label();
            this.olvcAgRule = new BrightIdeasSoftware.OLVColumn();
            this.lAggregationFields = new System.Windows.Forms.Label();
            this.AggregateFields = new BrightIdeasSoftware.ObjectListView();
            this.colChecked = new BrightIdeasSoftware.OLVColumn();
            this.colDescription = new BrightIdeasSoftware.OLVColumn();
            this.colTargetType = new BrightIdeasSoftware.OLVColumn();
            this.lblSaveInterval2 = new System.Windows.Forms.Label();
            this.lblDbSaveInterval = new System.Windows.Forms.Label();
            this.txtDatabaseSaveInterval = new System.Windows.Forms.TextBox();
            this.CheckStateRenderer1 = new BrightIdeasSoftware.CheckStateRenderer();
            this.grAggrFieldInfo.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.AggregateFields)).BeginInit();
            this.SuspendLayout();
            // 
            // olvcAgVersion
            // 
            this.olvcAgVersion.AspectName = "Version";
            resources.ApplyResources(this.olvcAgVersion, "olvcAgVersion");
            // 
            // olvcAgName
            // 
            this.olvcAgName.AspectName = "DisplayName";
            resources.ApplyResources(this.olvcAgName, "olvcAgName");
            this.olvcAgName.UseInitialLetterForGroup = true;
            // 
            // grAggrFieldInfo
            // 
            resources.ApplyResources(this.grAggrFieldInfo, "grAggrFieldInfo");
            this.grAggrFieldInfo.Controls.Add(this.lbAggregationFieldInfo);
            this.grAggrFieldInfo.Name = "grAggrFieldInfo";
            this.grAggrFieldInfo.TabStop = false;
            // 
            // lbAggregationFieldInfo
            // 
            resources.ApplyResources(this.lbAggregationFieldInfo, "lbAggregationFieldInfo");
            this.lbAggregationFieldInfo.Name = "lbAggregationFieldInfo";
            // 
            // olvcAgRule
            // 
            this.olvcAgRule.AspectName = "AggregationRuleType";
            resources.ApplyResources(this.olvcAgRule, "olvcAgRule");
            this.olvcAgRule.Hyperlink = true;
            this.olvcAgRule.IsVisible = false;
            // 
            // lAggregationFields
            // 
            resources.ApplyResources(this.lAggregationFields, "lAggregationFields");
            this.lAggregationFields.Name = "lAggregationFields";
            // 
            // AggregateFields
            // 
            this.AggregateFields.AllColumns.Add(this.colChecked);
            this.AggregateFields.AllColumns.Add(this.olvcAgName);
            this.AggregateFields.AllColumns.Add(this.olvcAgVersion);
            this.AggregateFields.AllColumns.Add(this.colDescription);
            this.AggregateFields.AllColumns.Add(this.olvcAgRule);
            this.AggregateFields.AllColumns.Add(this.colTargetType);
            this.AggregateFields.AllowColumnReorder = true;
            resources.ApplyResources(this.AggregateFields, "AggregateFields");
            this.AggregateFields.CheckBoxes = true;
            this.AggregateFields.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colChecked,
            this.olvcAgName,
            this.olvcAgVersion,
            this.colDescription,
            this.colTargetType});
            this.AggregateFields.Cursor = System.Windows.Forms.Cursors.Default;
            this.AggregateFields.FullRowSelect = true;
            this.AggregateFields.MultiSelect = false;
            this.AggregateFields.Name = "AggregateFields";
            this.AggregateFields.RenderNonEditableCheckboxesAsDisabled = true;
            this.AggregateFields.ShowCommandMenuOnRightClick = true;
            this.AggregateFields.ShowGroups = false;
            this.AggregateFields.TriStateCheckBoxes = true;
            this.AggregateFields.UseCompatibleStateImageBehavior = false;
            this.AggregateFields.UseExplorerTheme = true;
            this.AggregateFields.UseFiltering = true;
            this.AggregateFields.UseHyperlinks = true;
            this.AggregateFields.View = System.Windows.Forms.View.Details;
            this.AggregateFields.SelectedIndexChanged += new System.EventHandler(this.AggregateFields_SelectedIndexChanged);
            // 
            // colChecked
            // 
            this.colChecked.CheckBoxes = true;
            this.colChecked.MaximumWidth = 25;
            this.colChecked.MinimumWidth = 25;
            resources.ApplyResources(this.colChecked, "colChecked");
            // 
            // colDescription
            // 
            this.colDescription.AspectName = "Description";
            resources.ApplyResources(this.colDescription, "colDescription");
            this.colDescription.UseInitialLetterForGroup = true;
            // 
            // colTargetType
            // 
            this.colTargetType.AspectName = "TargetColumnType";
            resources.ApplyResources(this.colTargetType, "colTargetType");
            // 
            // lblSaveInterval2
            // 
            resources.ApplyResources(this.lblSaveInterval2, "lblSaveInterval2");
            this.lblSaveInterval2.Name = "lblSaveInterval2";
            // 
            // lblDbSaveInterval
            // 
            resources.ApplyResources(this.lblDbSaveInterval, "lblDbSaveInterval");
            this.lblDbSaveInterval.Name = "lblDbSaveInterval";
            // 
            // txtDatabaseSaveInterval
            // 
            resources.ApplyResources(this.txtDatabaseSaveInterval, "txtDatabaseSaveInterval");
            this.txtDatabaseSaveInterval.Name = "txtDatabaseSaveInterval";
            // 
            // AggregatorEdit
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblSaveInterval2);
            this.Controls.Add(this.lblDbSaveInterval);
            this.Controls.Add(this.txtDatabaseSaveInterval);
            this.Controls.Add(this.grAggrFieldInfo);
            this.Controls.Add(this.lAggregationFields);
            this.Controls.Add(this.AggregateFields);
            this.Name = "AggregatorEdit";
            this.grAggrFieldInfo.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.AggregateFields)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
            }

        #endregion

        private OLVColumn olvcAgVersion;
        private OLVColumn olvcAgName;
        private System.Windows.Forms.GroupBox grAggrFieldInfo;
        private System.Windows.Forms.Label lbAggregationFieldInfo;
        private OLVColumn olvcAgRule;
        private System.Windows.Forms.Label lAggregationFields;
        private ObjectListView AggregateFields;
        internal OLVColumn colDescription;
        internal OLVColumn colTargetType;
        internal System.Windows.Forms.Label lblSaveInterval2;
        internal System.Windows.Forms.Label lblDbSaveInterval;
        internal System.Windows.Forms.TextBox txtDatabaseSaveInterval;
        internal OLVColumn colChecked;
        internal CheckStateRenderer CheckStateRenderer1;
        }
    }
