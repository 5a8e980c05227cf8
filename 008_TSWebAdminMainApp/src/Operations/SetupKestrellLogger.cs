/*
 * Dialog for the request log settings. The constructor sets the check box and selects the period
 * by index, and because both controls are internal, the caller reads them directly after OK. OK
 * and Cancel close the dialog without validation.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace TSWebAdmin.MainApp.Operations
{
    /// <summary>
    /// Turns the server's request log on or off and picks how often it starts a new file. The
    /// period index follows the server's KestrelLogPeriod: every day, every week, every month.
    /// </summary>
    public class SetupKestrellLogger : Form
    {
        private IContainer components;
        internal CheckBox cbEnabled;
        internal ComboBox cbPeriod;
        private Label lblPeriod;
        private Button btnOK;
        private Button btnCancel;

        public SetupKestrellLogger(bool enabled, int period)
        {
            this.InitializeComponent();
            this.cbEnabled.Checked = enabled;
            // The three period items come from resources in designer order, so period must be
            // between 0 and 2, while -1 leaves nothing selected.
            this.cbPeriod.SelectedIndex = period;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SetupKestrellLogger));
            this.cbEnabled = new CheckBox();
            this.lblPeriod = new Label();
            this.cbPeriod = new ComboBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            //
            // cbEnabled
            //
            resources.ApplyResources(this.cbEnabled, "cbEnabled");
            this.cbEnabled.Name = "cbEnabled";
            this.cbEnabled.UseVisualStyleBackColor = true;
            //
            // lblPeriod
            //
            resources.ApplyResources(this.lblPeriod, "lblPeriod");
            this.lblPeriod.Name = "lblPeriod";
            //
            // cbPeriod
            //
            resources.ApplyResources(this.cbPeriod, "cbPeriod");
            this.cbPeriod.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbPeriod.FormattingEnabled = true;
            this.cbPeriod.Items.AddRange(new object[] {
                resources.GetString("cbPeriod.Items"),
                resources.GetString("cbPeriod.Items1"),
                resources.GetString("cbPeriod.Items2")});
            this.cbPeriod.Name = "cbPeriod";
            //
            // btnOK
            //
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            //
            // btnCancel
            //
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            //
            // SetupKestrellLogger
            //
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.cbPeriod);
            this.Controls.Add(this.lblPeriod);
            this.Controls.Add(this.cbEnabled);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetupKestrellLogger";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
