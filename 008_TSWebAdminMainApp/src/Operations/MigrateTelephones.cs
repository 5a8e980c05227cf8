/*
 * Runs a WinForms dialog that migrates stored telephone numbers with MigrateCodesEngine. The user
 * first enters country, region, long-distance and international codes, picks one or more number
 * formats and connects to the database. Every code edit and format click calls UpdateUI, which
 * rebuilds the format previews and decides what is enabled. The connection dialog replaces
 * connectionBuilder and shows lblConnected, and Start stays disabled until that label is visible.
 * Start passes a settings snapshot to the engine, and the engine's Processing and Completed events
 * are routed back to the form through Invoke.
 */
namespace TSWebAdmin.MainApp.Operations
{
    using QuataRo.Speech.AppSettings;
    using QuataRo.Tariscope.WebAdministration.ConnectionDialog;
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using global::System.Data.SqlClient;
    using TSWebAdmin.MainApp.Core;
    using TSWebAdmin.MainApp.Strings;

    /// <summary>
    /// The form owns the engine reference. It is created only on a confirmed Start, and Start is
    /// then disabled, so one form subscribes to the engine's events only once.
    /// </summary>
    public class MigrateTelephones : Form
    {
        /// <summary>
        /// The connection builder
        /// </summary>
        private SqlConnectionStringBuilder connectionBuilder;

        /// <summary>
        /// The engine
        /// </summary>
        private MigrateCodesEngine Engine;
        private System.ComponentModel.IContainer components;
        private Label label1;
        private TextBox tbLongDistance;
        private Label label2;
        private TextBox tbInternationCode;
        private GroupBox gbSelectFormat;
        private CheckBox cbInter;
        private FlowLayoutPanel flpLongInter;
        private Label lblLongInter;
        private CheckBox cbLongInter;
        private FlowLayoutPanel flpInternational;
        private Label lblInside;
        private Label lblNPlus;
        private Label lblPlus;
        private CheckBox cbWPlus;
        private CheckBox cbPlus;
        private Label label8;
        private TextBox tbCountryCode;
        private Label label11;
        private TextBox tbRegionCode;
        private Label label3;
        private RichTextBox rtbOutput;
        private Button btnCancel;
        private Button btnStart;
        private GroupBox gbCommonParams;
        private FlowLayoutPanel flpDTConnection;
        private Label label4;
        private LinkLabel llblConnect;
        private Label lblConnected;
        private MenuStrip menuStrip1;
        private ToolStripMenuItem helpToolStripMenuItem;
        private ToolStripMenuItem aboutToolStripMenuItem;
        private TableLayoutPanel tableLayoutPanel1;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel slblStatus;
        private ToolStripProgressBar prgBar;

        /// <summary>
        /// Loads the connection string from the ConnectionStrings section, key DefaultConnection,
        /// of the settings file at MainWindow.ConfigPath. The third argument is the default used by
        /// Read.
        /// </summary>
        public MigrateTelephones()
        {
            this.InitializeComponent();

            // The using block disposes the settings stream right after the single read.
            using (AppSettingsStream settings = new AppSettingsStream(MainWindow.ConfigPath))
            {
                this.connectionBuilder = new SqlConnectionStringBuilder(
                    connectionString: settings.Read<string>("ConnectionStrings",
                                                           "DefaultConnection",
                                                           "Data Source=.;Initial Catalog=Tariscope;Integrated Security=False;MultipleActiveResultSets=True;user id=sa;password=YOUR_PASSWORD;"));
            }
        }

        /// <summary>
        /// Each preview joins the raw text box values. For example, country 7, region 495,
        /// long-distance 8 and international 10 give "+7495", "7495", "8107495" and "8495".
        /// </summary>
        private void UpdateUI()
        {
            this.lblPlus.Text = "+" + this.tbCountryCode.Text + this.tbRegionCode.Text;
            this.lblNPlus.Text = this.tbCountryCode.Text + this.tbRegionCode.Text;
            this.lblLongInter.Text = this.tbLongDistance.Text + this.tbInternationCode.Text + this.tbCountryCode.Text + this.tbRegionCode.Text;
            this.lblInside.Text = this.tbLongDistance.Text + this.tbRegionCode.Text;

            // Long-distance alone enables the format built from it, and the combined format
            // needs both codes.
            bool v = !string.IsNullOrWhiteSpace(this.tbLongDistance.Text);
            bool i = !string.IsNullOrWhiteSpace(this.tbInternationCode.Text);
            if (v && i)
            {
                this.flpLongInter.Enabled = true;
                this.flpInternational.Enabled = true;
                this.cbLongInter.Enabled = true;
                this.cbInter.Enabled = true;
            }
            else
            {
                // With only the international code filled, this branch is skipped, so both
                // code-dependent formats are disabled, the same as when both codes are empty.
                if (v && !i)
                {
                    this.flpLongInter.Enabled = false;
                    this.flpInternational.Enabled = true;
                    this.cbLongInter.Enabled = false;
                    this.cbInter.Enabled = true;
                }
                else
                {
                    this.flpLongInter.Enabled = false;
                    this.flpInternational.Enabled = false;
                    this.cbLongInter.Enabled = false;
                    this.cbInter.Enabled = false;
                }
            }

            // The whole format group needs both a country code and a region code. If either is
            // blank, no format can be chosen.
            this.gbSelectFormat.Enabled = !string.IsNullOrWhiteSpace(this.tbCountryCode.Text) && !string.IsNullOrWhiteSpace(this.tbRegionCode.Text);
            // Start needs the format group enabled, at least one format checked and a completed
            // connection. A box that was checked and then disabled by the logic above still counts
            // here, because Checked is not cleared.
            this.btnStart.Enabled = this.gbSelectFormat.Enabled && (this.cbPlus.Checked || this.cbWPlus.Checked || this.cbLongInter.Checked || this.cbInter.Checked) && this.lblConnected.Visible == true;
        }

        /// <summary>
        /// Each of the four code text boxes routes its TextChanged event here, so the previews
        /// never lag behind the input.
        /// </summary>
        private void tbLongDistance_TextChanged(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        private void tbInternationCode_TextChanged(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        private void tbCountryCode_TextChanged(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        private void tbRegionCode_TextChnaged(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        /// <summary>
        /// Locks the dialog's catalog to "Tariscope". Only on OK are the builder replaced and the
        /// link swapped for the connected label, and the Start gate in UpdateUI reads that label's
        /// visibility. Cancelling leaves the previous state untouched.
        /// </summary>
        private void llblConnect_Click(object sender, MouseEventArgs e)
        {
            using (SQLConnectionDialog dialog = new SQLConnectionDialog(this.connectionBuilder))
            {
                dialog.SetupAndLockCataloge("Tariscope");
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    this.connectionBuilder = dialog.GetConnectionBuilder();
                    this.llblConnect.Visible = false;
                    this.lblConnected.Visible = true;
                    this.UpdateUI();
                }
            }
        }

        /// <summary>
        /// Shared Click handler for all four format check boxes, so each tick re-evaluates whether
        /// Start is allowed.
        /// </summary>
        private void cbPlus_Click(object sender, EventArgs e)
        {
            this.UpdateUI();
        }

        /// <summary>
        /// Builds the numbered help text from five resource strings, joined with newlines.
        /// </summary>
        private void HelpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MessageBox.Show("1. "
                + Resource.CodesMigrationHelpStep1 + "\n2. "
                + Resource.CodesMigrationHelpStep2 + "\n3. "
                + Resource.CodesMigrationHelpStep3 + "\n4. "
                + Resource.CodesMigrationHelpStep4 + "\n5. "
                + Resource.CodesMigrationHelpStep5,
                "Tariscope",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information);
        }

        private void AboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MessageBox.Show(Resource.CodesMigrationAboutLine1 + "\n"
                + Resource.CodesMigrationAboutLine2,
                "Tariscope",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information);
        }

        /// <summary>
        /// Runs only after the Yes/No confirmation. It hides the input panels and disables both
        /// buttons, so the settings cannot change and the form cannot be cancelled while the engine
        /// runs.
        /// </summary>
        private void btnStart_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(Resource.BeginMsgLine1 + " " + Resource.BeginMsgLine1_1 + "\n\n"
                + Resource.BeginMsgLine2,
                "Tariscope",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question) == DialogResult.Yes)
            {
                this.flpDTConnection.Visible = false;
                this.gbCommonParams.Visible = false;
                this.gbSelectFormat.Visible = false;
                this.btnCancel.Enabled = false;
                this.btnStart.Enabled = false;
                this.rtbOutput.Enabled = true;
                this.prgBar.Visible = true;

                // The handlers are attached before Start is called, so no progress or completion
                // event is raised before the form listens.
                this.Engine = MigrateCodesEngine.Instance(this.connectionBuilder.ConnectionString);
                this.Engine.Processing += new MigrateCodesEngineProcessEventHandler(this.Engine_Processing);
                this.Engine.Completed += new MigrateCodesEngineCompletedEventHandler(this.Engine_Completed);
                // Copies the current text and check states, so later changes to the controls do
                // not affect the running migration.
                this.Engine.SetSettings(new MigrateCodesSettings()
                {
                    CountryCode = this.tbCountryCode.Text,
                    RegionCode = this.tbRegionCode.Text,
                    InternationalCode = this.tbInternationCode.Text,
                    LongdistanceCode = this.tbLongDistance.Text,
                    FormatPlus = this.cbPlus.Checked,
                    FormatNoPlus = this.cbWPlus.Checked,
                    FormatLongAndInternationalCode = this.cbLongInter.Checked,
                    FormatInternationalCode = this.cbInter.Checked,
                });

                this.Engine.Start();
            }
        }

        /// <summary>
        /// Any exception from RefillLenghtCodes is swallowed, so the completion message still
        /// appears. The message is formatted with args.Processed and args.Total as its arguments.
        /// </summary>
        private void Engine_Completed(MigrateCodesEngineCompletedEventArg args)
        {
            try
            {
                this.Engine.RefillLenghtCodes();
            }
            catch
            {
            }

            // The box offers only an OK button, so in practice the form always closes afterwards.
            // Close goes through Invoke to run on the form's thread.
            if (MessageBox.Show(string.Format(Resource.MigrationSucesfullyLine1 + "\n" + Resource.MigrationSucesfullyLine2, args.Processed, args.Total),
                "Tariscope",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information) == DialogResult.OK)
            {
                this.Invoke(new Action(() =>
                {
                    this.Close();
                }));
            }
        }

        /// <summary>
        /// Routes each progress report through Invoke before touching the controls.
        /// ToolStripProgressBar.Value throws outside its Minimum to Maximum range, so GetPercent
        /// must stay within the bar's range.
        /// </summary>
        private void Engine_Processing(MigrateCodesEngineProcessEventArg args)
        {
            this.Invoke(new Action(() =>
            {
                this.rtbOutput.Text += args.GetMessage();
                this.slblStatus.Text = args.GetProcessName();
                this.prgBar.Value = args.GetPercent();
            }));
        }

        /// <summary>
        /// Wired to btnCancel. It simply closes the form and is disabled once a migration starts.
        /// </summary>
        private void Button1_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Moves the caret to the end after every append, so the newest engine message stays in
        /// view.
        /// </summary>
        private void RtbOutput_TextChanged(object sender, EventArgs e)
        {
            this.rtbOutput.SelectionStart = this.rtbOutput.Text.Length;
            this.rtbOutput.ScrollToCaret();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components holds only designer-created components. The dialog's own controls are
            // released by base.Dispose.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MigrateTelephones));
            this.label1 = new System.Windows.Forms.Label();
            this.tbLongDistance = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tbInternationCode = new System.Windows.Forms.TextBox();
            this.gbSelectFormat = new System.Windows.Forms.GroupBox();
            this.cbInter = new System.Windows.Forms.CheckBox();
            this.flpLongInter = new System.Windows.Forms.FlowLayoutPanel();
            this.lblLongInter = new System.Windows.Forms.Label();
            this.cbLongInter = new System.Windows.Forms.CheckBox();
            this.flpInternational = new System.Windows.Forms.FlowLayoutPanel();
            this.lblInside = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lblNPlus = new System.Windows.Forms.Label();
            this.lblPlus = new System.Windows.Forms.Label();
            this.cbWPlus = new System.Windows.Forms.CheckBox();
            this.cbPlus = new System.Windows.Forms.CheckBox();
            this.label8 = new System.Windows.Forms.Label();
            this.tbCountryCode = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.tbRegionCode = new System.Windows.Forms.TextBox();
            this.rtbOutput = new System.Windows.Forms.RichTextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnStart = new System.Windows.Forms.Button();
            this.gbCommonParams = new System.Windows.Forms.GroupBox();
            this.flpDTConnection = new System.Windows.Forms.FlowLayoutPanel();
            this.label4 = new System.Windows.Forms.Label();
            this.llblConnect = new System.Windows.Forms.LinkLabel();
            this.lblConnected = new System.Windows.Forms.Label();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.slblStatus = new System.Windows.Forms.ToolStripStatusLabel();
            this.prgBar = new System.Windows.Forms.ToolStripProgressBar();
            this.gbSelectFormat.SuspendLayout();
            this.flpLongInter.SuspendLayout();
            this.flpInternational.SuspendLayout();
            this.gbCommonParams.SuspendLayout();
            this.flpDTConnection.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // tbLongDistance
            // 
            resources.ApplyResources(this.tbLongDistance, "tbLongDistance");
            this.tbLongDistance.Name = "tbLongDistance";
            this.tbLongDistance.TextChanged += new System.EventHandler(this.tbLongDistance_TextChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // tbInternationCode
            // 
            resources.ApplyResources(this.tbInternationCode, "tbInternationCode");
            this.tbInternationCode.Name = "tbInternationCode";
            this.tbInternationCode.TextChanged += new System.EventHandler(this.tbInternationCode_TextChanged);
            // 
            // gbSelectFormat
            // 
            resources.ApplyResources(this.gbSelectFormat, "gbSelectFormat");
            this.gbSelectFormat.Controls.Add(this.cbInter);
            this.gbSelectFormat.Controls.Add(this.flpLongInter);
            this.gbSelectFormat.Controls.Add(this.cbLongInter);
            this.gbSelectFormat.Controls.Add(this.flpInternational);
            this.gbSelectFormat.Controls.Add(this.lblNPlus);
            this.gbSelectFormat.Controls.Add(this.lblPlus);
            this.gbSelectFormat.Controls.Add(this.cbWPlus);
            this.gbSelectFormat.Controls.Add(this.cbPlus);
            this.gbSelectFormat.Name = "gbSelectFormat";
            this.gbSelectFormat.TabStop = false;
            // 
            // cbInter
            // 
            resources.ApplyResources(this.cbInter, "cbInter");
            this.cbInter.Name = "cbInter";
            this.cbInter.UseVisualStyleBackColor = true;
            this.cbInter.Click += new System.EventHandler(this.cbPlus_Click);
            // 
            // flpLongInter
            // 
            resources.ApplyResources(this.flpLongInter, "flpLongInter");
            this.flpLongInter.Controls.Add(this.lblLongInter);
            this.flpLongInter.Name = "flpLongInter";
            // 
            // lblLongInter
            // 
            resources.ApplyResources(this.lblLongInter, "lblLongInter");
            this.lblLongInter.Name = "lblLongInter";
            // 
            // cbLongInter
            // 
            resources.ApplyResources(this.cbLongInter, "cbLongInter");
            this.cbLongInter.Name = "cbLongInter";
            this.cbLongInter.UseVisualStyleBackColor = true;
            this.cbLongInter.Click += new System.EventHandler(this.cbPlus_Click);
            // 
            // flpInternational
            // 
            resources.ApplyResources(this.flpInternational, "flpInternational");
            this.flpInternational.Controls.Add(this.lblInside);
            this.flpInternational.Controls.Add(this.label3);
            this.flpInternational.Name = "flpInternational";
            // 
            // lblInside
            // 
            resources.ApplyResources(this.lblInside, "lblInside");
            this.lblInside.Name = "lblInside";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // lblNPlus
            // 
            resources.ApplyResources(this.lblNPlus, "lblNPlus");
            this.lblNPlus.Name = "lblNPlus";
            // 
            // lblPlus
            // 
            resources.ApplyResources(this.lblPlus, "lblPlus");
            this.lblPlus.Name = "lblPlus";
            // 
            // cbWPlus
            // 
            resources.ApplyResources(this.cbWPlus, "cbWPlus");
            this.cbWPlus.Name = "cbWPlus";
            this.cbWPlus.UseVisualStyleBackColor = true;
            this.cbWPlus.Click += new System.EventHandler(this.cbPlus_Click);
            // 
            // cbPlus
            // 
            resources.ApplyResources(this.cbPlus, "cbPlus");
            this.cbPlus.Name = "cbPlus";
            this.cbPlus.UseVisualStyleBackColor = true;
            this.cbPlus.Click += new System.EventHandler(this.cbPlus_Click);
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // tbCountryCode
            // 
            resources.ApplyResources(this.tbCountryCode, "tbCountryCode");
            this.tbCountryCode.Name = "tbCountryCode";
            this.tbCountryCode.TextChanged += new System.EventHandler(this.tbCountryCode_TextChanged);
            // 
            // label11
            // 
            resources.ApplyResources(this.label11, "label11");
            this.label11.Name = "label11";
            // 
            // tbRegionCode
            // 
            resources.ApplyResources(this.tbRegionCode, "tbRegionCode");
            this.tbRegionCode.Name = "tbRegionCode";
            this.tbRegionCode.TextChanged += new System.EventHandler(this.tbRegionCode_TextChnaged);
            // 
            // rtbOutput
            // 
            resources.ApplyResources(this.rtbOutput, "rtbOutput");
            this.rtbOutput.Name = "rtbOutput";
            this.rtbOutput.ReadOnly = true;
            this.rtbOutput.TextChanged += new System.EventHandler(this.RtbOutput_TextChanged);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.Button1_Click);
            // 
            // btnStart
            // 
            resources.ApplyResources(this.btnStart, "btnStart");
            this.btnStart.Name = "btnStart";
            this.btnStart.UseVisualStyleBackColor = true;
            this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
            // 
            // gbCommonParams
            // 
            resources.ApplyResources(this.gbCommonParams, "gbCommonParams");
            this.gbCommonParams.Controls.Add(this.label1);
            this.gbCommonParams.Controls.Add(this.tbLongDistance);
            this.gbCommonParams.Controls.Add(this.label8);
            this.gbCommonParams.Controls.Add(this.tbCountryCode);
            this.gbCommonParams.Controls.Add(this.label2);
            this.gbCommonParams.Controls.Add(this.tbRegionCode);
            this.gbCommonParams.Controls.Add(this.tbInternationCode);
            this.gbCommonParams.Controls.Add(this.label11);
            this.gbCommonParams.Name = "gbCommonParams";
            this.gbCommonParams.TabStop = false;
            // 
            // flpDTConnection
            // 
            resources.ApplyResources(this.flpDTConnection, "flpDTConnection");
            this.flpDTConnection.Controls.Add(this.label4);
            this.flpDTConnection.Controls.Add(this.llblConnect);
            this.flpDTConnection.Controls.Add(this.lblConnected);
            this.flpDTConnection.Name = "flpDTConnection";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // llblConnect
            // 
            resources.ApplyResources(this.llblConnect, "llblConnect");
            this.llblConnect.Name = "llblConnect";
            this.llblConnect.TabStop = true;
            this.llblConnect.MouseClick += new System.Windows.Forms.MouseEventHandler(this.llblConnect_Click);
            // 
            // lblConnected
            // 
            resources.ApplyResources(this.lblConnected, "lblConnected");
            this.lblConnected.ForeColor = System.Drawing.Color.ForestGreen;
            this.lblConnected.Name = "lblConnected";
            // 
            // menuStrip1
            // 
            resources.ApplyResources(this.menuStrip1, "menuStrip1");
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.helpToolStripMenuItem,
            this.aboutToolStripMenuItem});
            this.menuStrip1.Name = "menuStrip1";
            // 
            // helpToolStripMenuItem
            // 
            resources.ApplyResources(this.helpToolStripMenuItem, "helpToolStripMenuItem");
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Click += new System.EventHandler(this.HelpToolStripMenuItem_Click);
            // 
            // aboutToolStripMenuItem
            // 
            resources.ApplyResources(this.aboutToolStripMenuItem, "aboutToolStripMenuItem");
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.AboutToolStripMenuItem_Click);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.flpDTConnection, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.gbCommonParams, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.gbSelectFormat, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.rtbOutput, 0, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // statusStrip1
            // 
            resources.ApplyResources(this.statusStrip1, "statusStrip1");
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.slblStatus,
            this.prgBar});
            this.statusStrip1.Name = "statusStrip1";
            // 
            // slblStatus
            // 
            resources.ApplyResources(this.slblStatus, "slblStatus");
            this.slblStatus.Name = "slblStatus";
            // 
            // prgBar
            // 
            resources.ApplyResources(this.prgBar, "prgBar");
            this.prgBar.Name = "prgBar";
            this.prgBar.Step = 1;
            // 
            // MigrateTelephones
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.btnStart);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.menuStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "MigrateTelephones";
            this.gbSelectFormat.ResumeLayout(false);
            this.gbSelectFormat.PerformLayout();
            this.flpLongInter.ResumeLayout(false);
            this.flpLongInter.PerformLayout();
            this.flpInternational.ResumeLayout(false);
            this.flpInternational.PerformLayout();
            this.gbCommonParams.ResumeLayout(false);
            this.gbCommonParams.PerformLayout();
            this.flpDTConnection.ResumeLayout(false);
            this.flpDTConnection.PerformLayout();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
