namespace CollectorMC.Applets
{
    partial class frmCreateTableDlg
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCreateTableDlg));
            this.btCancel = new System.Windows.Forms.Button();
            this.btOK = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txTableName = new System.Windows.Forms.TextBox();
            this.olvTableColumns = new BrightIdeasSoftware.ObjectListView();
            this.olvcField = new BrightIdeasSoftware.OLVColumn();
            this.olvcColumnName = new BrightIdeasSoftware.OLVColumn();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbPrimaryKey = new System.Windows.Forms.ComboBox();
            this.chkCreateIndex = new System.Windows.Forms.CheckBox();
            this.chkCreateReportingStruct = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.olvTableColumns)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // btCancel
            // 
            resources.ApplyResources(this.btCancel, "btCancel");
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.errorProvider.SetError(this.btCancel, resources.GetString("btCancel.Error"));
            this.errorProvider.SetIconAlignment(this.btCancel, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("btCancel.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.btCancel, ((int)(resources.GetObject("btCancel.IconPadding"))));
            this.btCancel.Name = "btCancel";
            this.btCancel.UseVisualStyleBackColor = true;
            // 
            // btOK
            // 
            resources.ApplyResources(this.btOK, "btOK");
            this.errorProvider.SetError(this.btOK, resources.GetString("btOK.Error"));
            this.errorProvider.SetIconAlignment(this.btOK, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("btOK.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.btOK, ((int)(resources.GetObject("btOK.IconPadding"))));
            this.btOK.Name = "btOK";
            this.btOK.UseVisualStyleBackColor = true;
            this.btOK.Click += new System.EventHandler(this.DialogAccept_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.errorProvider.SetError(this.label1, resources.GetString("label1.Error"));
            this.errorProvider.SetIconAlignment(this.label1, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("label1.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.label1, ((int)(resources.GetObject("label1.IconPadding"))));
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.errorProvider.SetError(this.label2, resources.GetString("label2.Error"));
            this.errorProvider.SetIconAlignment(this.label2, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("label2.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.label2, ((int)(resources.GetObject("label2.IconPadding"))));
            this.label2.Name = "label2";
            // 
            // txTableName
            // 
            resources.ApplyResources(this.txTableName, "txTableName");
            this.errorProvider.SetError(this.txTableName, resources.GetString("txTableName.Error"));
            this.errorProvider.SetIconAlignment(this.txTableName, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("txTableName.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.txTableName, ((int)(resources.GetObject("txTableName.IconPadding"))));
            this.txTableName.Name = "txTableName";
            // 
            // olvTableColumns
            // 
            resources.ApplyResources(this.olvTableColumns, "olvTableColumns");
            this.olvTableColumns.AllColumns.Add(this.olvcField);
            this.olvTableColumns.AllColumns.Add(this.olvcColumnName);
            this.olvTableColumns.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.olvcField,
            this.olvcColumnName});
            this.errorProvider.SetError(this.olvTableColumns, resources.GetString("olvTableColumns.Error"));
            this.olvTableColumns.FullRowSelect = true;
            this.errorProvider.SetIconAlignment(this.olvTableColumns, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("olvTableColumns.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.olvTableColumns, ((int)(resources.GetObject("olvTableColumns.IconPadding"))));
            this.olvTableColumns.Name = "olvTableColumns";
            this.olvTableColumns.OverlayText.Text = resources.GetString("resource.Text");
            this.olvTableColumns.ShowGroups = false;
            this.olvTableColumns.UseCompatibleStateImageBehavior = false;
            this.olvTableColumns.View = System.Windows.Forms.View.Details;
            // 
            // olvcField
            // 
            this.olvcField.FillsFreeSpace = true;
            resources.ApplyResources(this.olvcField, "olvcField");
            // 
            // olvcColumnName
            // 
            this.olvcColumnName.FillsFreeSpace = true;
            resources.ApplyResources(this.olvcColumnName, "olvcColumnName");
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            resources.ApplyResources(this.errorProvider, "errorProvider");
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.errorProvider.SetError(this.label3, resources.GetString("label3.Error"));
            this.errorProvider.SetIconAlignment(this.label3, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("label3.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.label3, ((int)(resources.GetObject("label3.IconPadding"))));
            this.label3.Name = "label3";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.errorProvider.SetError(this.label4, resources.GetString("label4.Error"));
            this.errorProvider.SetIconAlignment(this.label4, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("label4.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.label4, ((int)(resources.GetObject("label4.IconPadding"))));
            this.label4.Name = "label4";
            // 
            // cmbPrimaryKey
            // 
            resources.ApplyResources(this.cmbPrimaryKey, "cmbPrimaryKey");
            this.cmbPrimaryKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.errorProvider.SetError(this.cmbPrimaryKey, resources.GetString("cmbPrimaryKey.Error"));
            this.cmbPrimaryKey.FormattingEnabled = true;
            this.errorProvider.SetIconAlignment(this.cmbPrimaryKey, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("cmbPrimaryKey.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.cmbPrimaryKey, ((int)(resources.GetObject("cmbPrimaryKey.IconPadding"))));
            this.cmbPrimaryKey.Items.AddRange(new object[] {
            resources.GetString("cmbPrimaryKey.Items"),
            resources.GetString("cmbPrimaryKey.Items1"),
            resources.GetString("cmbPrimaryKey.Items2")});
            this.cmbPrimaryKey.Name = "cmbPrimaryKey";
            // 
            // chkCreateIndex
            // 
            resources.ApplyResources(this.chkCreateIndex, "chkCreateIndex");
            this.errorProvider.SetError(this.chkCreateIndex, resources.GetString("chkCreateIndex.Error"));
            this.errorProvider.SetIconAlignment(this.chkCreateIndex, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("chkCreateIndex.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.chkCreateIndex, ((int)(resources.GetObject("chkCreateIndex.IconPadding"))));
            this.chkCreateIndex.Name = "chkCreateIndex";
            this.chkCreateIndex.UseVisualStyleBackColor = true;
            // 
            // chkCreateReportingStruct
            // 
            resources.ApplyResources(this.chkCreateReportingStruct, "chkCreateReportingStruct");
            this.errorProvider.SetError(this.chkCreateReportingStruct, resources.GetString("chkCreateReportingStruct.Error"));
            this.errorProvider.SetIconAlignment(this.chkCreateReportingStruct, ((System.Windows.Forms.ErrorIconAlignment)(resources.GetObject("chkCreateReportingStruct.IconAlignment"))));
            this.errorProvider.SetIconPadding(this.chkCreateReportingStruct, ((int)(resources.GetObject("chkCreateReportingStruct.IconPadding"))));
            this.chkCreateReportingStruct.Name = "chkCreateReportingStruct";
            this.chkCreateReportingStruct.UseVisualStyleBackColor = true;
            // 
            // frmCreateTableDlg
            // 
            this.AcceptButton = this.btOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btCancel;
            this.Controls.Add(this.chkCreateReportingStruct);
            this.Controls.Add(this.chkCreateIndex);
            this.Controls.Add(this.cmbPrimaryKey);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.olvTableColumns);
            this.Controls.Add(this.txTableName);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btOK);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.label3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCreateTableDlg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.frmCreateTableDlg_Load);
            ((System.ComponentModel.ISupportInitialize)(this.olvTableColumns)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btCancel;
        private System.Windows.Forms.Button btOK;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txTableName;
        private BrightIdeasSoftware.ObjectListView olvTableColumns;
        private System.Windows.Forms.ErrorProvider errorProvider;
        private BrightIdeasSoftware.OLVColumn olvcField;
        private BrightIdeasSoftware.OLVColumn olvcColumnName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cmbPrimaryKey;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.CheckBox chkCreateIndex;
        private System.Windows.Forms.CheckBox chkCreateReportingStruct;
    }
}
