/*
 * Dialog with a user list and a checked list of views. Both are left empty here and exposed as
 * internal fields for the code that fills and reads them. OK and Cancel close it through their
 * DialogResult values without any checks.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace TSWebAdmin.MainApp.Operations
{
    /// <summary>
    /// Picks the user who receives the old views and the views to copy; ViewsMigrateManager fills
    /// both lists and does the copying on OK.
    /// </summary>
    public class MigrateViews : Form
    {
        private IContainer components;
        private Label lblUser;
        internal ComboBox cbUser;
        private Label lblViews;
        /// <summary>
        /// CheckOnClick is set, so a single click toggles a view's check.
        /// </summary>
        internal CheckedListBox cblViews;
        private Button btnOK;
        private Button btnCancel;

        public MigrateViews()
        {
            this.InitializeComponent();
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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MigrateViews));
            this.lblUser = new Label();
            this.cbUser = new ComboBox();
            this.lblViews = new Label();
            this.cblViews = new CheckedListBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            //
            // lblUser
            //
            resources.ApplyResources(this.lblUser, "lblUser");
            this.lblUser.Name = "lblUser";
            //
            // cbUser
            //
            resources.ApplyResources(this.cbUser, "cbUser");
            this.cbUser.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbUser.FormattingEnabled = true;
            this.cbUser.Name = "cbUser";
            //
            // lblViews
            //
            resources.ApplyResources(this.lblViews, "lblViews");
            this.lblViews.Name = "lblViews";
            //
            // cblViews
            //
            resources.ApplyResources(this.cblViews, "cblViews");
            this.cblViews.CheckOnClick = true;
            this.cblViews.FormattingEnabled = true;
            this.cblViews.Name = "cblViews";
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
            // MigrateViews
            //
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.cblViews);
            this.Controls.Add(this.lblViews);
            this.Controls.Add(this.cbUser);
            this.Controls.Add(this.lblUser);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MigrateViews";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
