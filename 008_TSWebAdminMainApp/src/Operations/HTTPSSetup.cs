/*
 * Dialog that shows the server's HTTPS settings and returns the edited values through getter
 * methods. The constructor fills the controls from the values passed in, and the caller reads the
 * getters after ShowDialog returns OK. OK closes the dialog only when ValidateSettings finds no
 * fault, while Cancel closes it through its own DialogResult. The two radio buttons choose between
 * the file group and the store group, and only the chosen group is enabled.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp.Operations
{
    /// <summary>
    /// Edits the server's HTTPS settings (the Startup section): ports, redirection and where the
    /// certificate comes from, a file with its password or a certificate store found by subject
    /// name. Store and location are the values of StoreName and StoreLocation, as the server
    /// casts them.
    /// </summary>
    public class HTTPSSetup : Form
    {
        private IContainer components;
        private CheckBox cbEnabled;
        private CheckBox cbRedirect;
        private Label lblPorts;
        private TextBox tbPorts;
        private RadioButton rbFile;
        private RadioButton rbStore;
        private GroupBox gbFile;
        private Label lblPath;
        private TextBox tbPath;
        private Button btnBrowse;
        private Label lblPassword;
        private TextBox tbPassword;
        private Label lblConfirm;
        private TextBox tbConfirm;
        private GroupBox gbStore;
        private Label lblStore;
        private ComboBox cbStore;
        private Label lblLocation;
        private ComboBox cbLocation;
        private Label lblCN;
        private TextBox tbCN;
        private Button btnOK;
        private Button btnCancel;

        public HTTPSSetup(bool enabled, bool redirect, string ports, string host, string sslPath, string sslPassword, int store, int location, bool loadFromFile)
        {
            this.InitializeComponent();
            // GetNames lists the names in order of their values, which is what lets a list index
            // stand for an enum value.
            this.cbStore.Items.AddRange(Enum.GetNames(typeof(StoreName)));
            this.cbLocation.Items.AddRange(Enum.GetNames(typeof(StoreLocation)));

            this.cbEnabled.Checked = enabled;
            this.cbRedirect.Checked = redirect;
            this.tbPorts.Text = ports;
            this.tbCN.Text = host;
            this.tbPath.Text = sslPath;
            this.tbPassword.Text = sslPassword;
            // The confirm box starts with the same password, so an unchanged password passes the
            // match check.
            this.tbConfirm.Text = sslPassword;
            // Both enums start at 1, so the value is the list index plus one.
            this.cbStore.SelectedIndex = store - 1;
            // StoreLocation has CurrentUser = 1 and LocalMachine = 2, so location 2 selects index
            // 1. A value of 0 gives index -1, which means no selection, and GetStoreLocation then
            // returns 0 again.
            this.cbLocation.SelectedIndex = location - 1;
            this.rbFile.Checked = loadFromFile;
            this.rbStore.Checked = !loadFromFile;
            // Needed because setting rbFile to the value it already has raises no CheckedChanged.
            // For example, when loadFromFile is false, neither assignment above triggers the
            // handler.
            this.UpdateUI();
        }

        public bool IsEnabled() => this.cbEnabled.Checked;

        public bool IsRedirection() => this.cbRedirect.Checked;

        public string GetPorts() => this.tbPorts.Text;

        public string GetSSLPath() => this.tbPath.Text;

        public string GetSSLPassword() => this.tbPassword.Text;

        /// <summary>
        /// Inverse of the constructor's minus one: index 0, the first name, gives 1.
        /// </summary>
        public int GetStore() => this.cbStore.SelectedIndex + 1;

        public int GetStoreLocation() => this.cbLocation.SelectedIndex + 1;

        public string GetCN() => this.tbCN.Text;

        /// <summary>
        /// Both radio buttons sit directly on the form, so checking one clears the other and this
        /// single value is enough to tell the two sources apart.
        /// </summary>
        public bool GetLoadFromFile() => this.rbFile.Checked;

        private void UpdateUI()
        {
            // A disabled group also disables its children, so only the chosen source can be
            // edited. Values in the other group are kept and are still returned by the getters.
            this.gbFile.Enabled = this.rbFile.Checked;
            this.gbStore.Enabled = this.rbStore.Checked;
        }

        /// <summary>
        /// Settings are checked only when HTTPS is on; a message names the first fault found.
        /// </summary>
        private string ValidateSettings()
        {
            // With HTTPS off, nothing is checked, and OK accepts any ports or certificate values.
            if (!this.cbEnabled.Checked)
            {
                return null;
            }

            // Empty pieces are dropped, so a text made only of separators counts as no port.
            string[] ports = this.tbPorts.Text.Split(new[] { MainWindow.PORT_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries);
            if (ports.Length == 0)
            {
                return Resource.EmptyPort;
            }

            foreach (string port in ports)
            {
                // int.TryParse accepts surrounding spaces and a sign, so " 443" passes, while "-1"
                // parses but fails the range check.
                if (!int.TryParse(port, out int p) || p < 1 || p > 65535)
                {
                    return string.Format(Resource.IncorrectPortFormat, port);
                }
            }

            // Only the chosen source is checked: file mode needs an existing file and matching
            // passwords, and store mode needs a subject name.
            if (this.rbFile.Checked)
            {
                if (!File.Exists(this.tbPath.Text))
                {
                    return Resource.CertNotFound;
                }

                // An empty password is accepted as long as both boxes are empty.
                if (this.tbPassword.Text != this.tbConfirm.Text)
                {
                    return Resource.PasswordsNotMatch;
                }
            }
            else if (string.IsNullOrWhiteSpace(this.tbCN.Text))
            {
                return Resource.CNEmpty;
            }

            return null;
        }

        private void rbFile_CheckedChanged(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                // Each filter is a label|pattern pair: the first shows .pfx and .p12 files, the
                // second shows all files.
                dialog.Filter = "*.pfx;*.p12|*.pfx;*.p12|*.*|*.*";
                dialog.FileName = this.tbPath.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    this.tbPath.Text = dialog.FileName;
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string error = this.ValidateSettings();
            if (error != null)
            {
                MessageBox.Show(this, error, Resource.Validation, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // The dialog stays open so the user can correct the named field.
                return;
            }

            // On a modal form this closes the dialog. It is the only way to get OK, because btnOK
            // has no DialogResult of its own.
            this.DialogResult = DialogResult.OK;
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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(HTTPSSetup));
            this.cbEnabled = new CheckBox();
            this.cbRedirect = new CheckBox();
            this.lblPorts = new Label();
            this.tbPorts = new TextBox();
            this.rbFile = new RadioButton();
            this.rbStore = new RadioButton();
            this.gbFile = new GroupBox();
            this.lblPath = new Label();
            this.tbPath = new TextBox();
            this.btnBrowse = new Button();
            this.lblPassword = new Label();
            this.tbPassword = new TextBox();
            this.lblConfirm = new Label();
            this.tbConfirm = new TextBox();
            this.gbStore = new GroupBox();
            this.lblStore = new Label();
            this.cbStore = new ComboBox();
            this.lblLocation = new Label();
            this.cbLocation = new ComboBox();
            this.lblCN = new Label();
            this.tbCN = new TextBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.gbFile.SuspendLayout();
            this.gbStore.SuspendLayout();
            this.SuspendLayout();
            //
            // cbEnabled
            //
            resources.ApplyResources(this.cbEnabled, "cbEnabled");
            this.cbEnabled.Name = "cbEnabled";
            this.cbEnabled.UseVisualStyleBackColor = true;
            //
            // cbRedirect
            //
            resources.ApplyResources(this.cbRedirect, "cbRedirect");
            this.cbRedirect.Name = "cbRedirect";
            this.cbRedirect.UseVisualStyleBackColor = true;
            //
            // lblPorts
            //
            resources.ApplyResources(this.lblPorts, "lblPorts");
            this.lblPorts.Name = "lblPorts";
            //
            // tbPorts
            //
            resources.ApplyResources(this.tbPorts, "tbPorts");
            this.tbPorts.Name = "tbPorts";
            //
            // rbFile
            //
            resources.ApplyResources(this.rbFile, "rbFile");
            this.rbFile.Name = "rbFile";
            this.rbFile.UseVisualStyleBackColor = true;
            this.rbFile.CheckedChanged += new EventHandler(this.rbFile_CheckedChanged);
            //
            // rbStore
            //
            resources.ApplyResources(this.rbStore, "rbStore");
            this.rbStore.Name = "rbStore";
            this.rbStore.UseVisualStyleBackColor = true;
            //
            // gbFile
            //
            resources.ApplyResources(this.gbFile, "gbFile");
            this.gbFile.Controls.Add(this.lblPath);
            this.gbFile.Controls.Add(this.tbPath);
            this.gbFile.Controls.Add(this.btnBrowse);
            this.gbFile.Controls.Add(this.lblPassword);
            this.gbFile.Controls.Add(this.tbPassword);
            this.gbFile.Controls.Add(this.lblConfirm);
            this.gbFile.Controls.Add(this.tbConfirm);
            this.gbFile.Name = "gbFile";
            this.gbFile.TabStop = false;
            //
            // lblPath
            //
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.Name = "lblPath";
            //
            // tbPath
            //
            resources.ApplyResources(this.tbPath, "tbPath");
            this.tbPath.Name = "tbPath";
            //
            // btnBrowse
            //
            resources.ApplyResources(this.btnBrowse, "btnBrowse");
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            //
            // lblPassword
            //
            resources.ApplyResources(this.lblPassword, "lblPassword");
            this.lblPassword.Name = "lblPassword";
            //
            // tbPassword
            //
            resources.ApplyResources(this.tbPassword, "tbPassword");
            this.tbPassword.Name = "tbPassword";
            this.tbPassword.UseSystemPasswordChar = true;
            //
            // lblConfirm
            //
            resources.ApplyResources(this.lblConfirm, "lblConfirm");
            this.lblConfirm.Name = "lblConfirm";
            //
            // tbConfirm
            //
            resources.ApplyResources(this.tbConfirm, "tbConfirm");
            this.tbConfirm.Name = "tbConfirm";
            this.tbConfirm.UseSystemPasswordChar = true;
            //
            // gbStore
            //
            resources.ApplyResources(this.gbStore, "gbStore");
            this.gbStore.Controls.Add(this.lblStore);
            this.gbStore.Controls.Add(this.cbStore);
            this.gbStore.Controls.Add(this.lblLocation);
            this.gbStore.Controls.Add(this.cbLocation);
            this.gbStore.Controls.Add(this.lblCN);
            this.gbStore.Controls.Add(this.tbCN);
            this.gbStore.Name = "gbStore";
            this.gbStore.TabStop = false;
            //
            // lblStore
            //
            resources.ApplyResources(this.lblStore, "lblStore");
            this.lblStore.Name = "lblStore";
            //
            // cbStore
            //
            resources.ApplyResources(this.cbStore, "cbStore");
            this.cbStore.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbStore.Name = "cbStore";
            //
            // lblLocation
            //
            resources.ApplyResources(this.lblLocation, "lblLocation");
            this.lblLocation.Name = "lblLocation";
            //
            // cbLocation
            //
            resources.ApplyResources(this.cbLocation, "cbLocation");
            this.cbLocation.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbLocation.Name = "cbLocation";
            //
            // lblCN
            //
            resources.ApplyResources(this.lblCN, "lblCN");
            this.lblCN.Name = "lblCN";
            //
            // tbCN
            //
            resources.ApplyResources(this.tbCN, "tbCN");
            this.tbCN.Name = "tbCN";
            //
            // btnOK
            //
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            //
            // btnCancel
            //
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            //
            // HTTPSSetup
            //
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.gbStore);
            this.Controls.Add(this.gbFile);
            this.Controls.Add(this.rbStore);
            this.Controls.Add(this.rbFile);
            this.Controls.Add(this.tbPorts);
            this.Controls.Add(this.lblPorts);
            this.Controls.Add(this.cbRedirect);
            this.Controls.Add(this.cbEnabled);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "HTTPSSetup";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.gbFile.ResumeLayout(false);
            this.gbFile.PerformLayout();
            this.gbStore.ResumeLayout(false);
            this.gbStore.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
