/*
 * Configures and runs a web server as Windows services from a Windows Forms window. On load it
 * reads the SQL connection string and the HTTP and HTTPS port lists from a JSON settings file
 * under the www folder. The SQL link, HTTPS and logger menu items edit that same file through
 * AppSettingsStream. Install validates the ports and the database connection, writes the HTTP
 * ports back, registers the executable as a service and starts it. Uninstall stops and removes
 * three services in turn, and Restart runs both. The HTTPPorts and HTTPSPorts lists are shared
 * state: Load fills them, validation and the HTTPS dialog replace them, and GetURL reads them to
 * build the browser address.
 */
using System.Data.SqlClient;

using QuataRo.Speech.AppSettings;

using QuataRo.Shared.Components;
using QuataRo.Tariscope.WebAdministration;
using QuataRo.Tariscope.WebAdministration.ConnectionDialog;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Common;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.ServiceProcess;
using System.Threading;
using System.Windows.Forms;

using TSWebAdmin.MainApp.Core;
using TSWebAdmin.MainApp.Operations;
using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp
{
  public class MainWindow : Form
  {
    /// <summary>
    /// Both paths resolve against the application base directory rather than the working directory,
    /// so every handler opens the same settings file wherever the tool is launched from.
    /// </summary>
    public static readonly string ConfigPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www", "appsettings.Production.json");
    private static readonly string KestrelPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www", "kestrel.exe");

    public const string PORT_SEPARATOR = ",";
    private const string SERVICE_NAME = "TS.MAIN";
    private const string REPORTER_NAME = "TS.REPORTER";
    private const string SCHEDULER_NAME = "TS.SCHEDULER";

    #region Fields
    /// <summary>
    /// Set only by the language switch, so that closing this window for its replacement does not
    /// end the application; FormClosing resets it after one use.
    /// </summary>
    private bool NoExit = false;
    private SqlConnectionStringBuilder connectionBuilder;
    /// <summary>
    /// Ports are kept as strings exactly as split from the text; HTTPSPorts stays empty unless
    /// HTTPS is enabled in the settings.
    /// </summary>
    private readonly List<string> HTTPPorts;
    private readonly List<string> HTTPSPorts;
    private readonly List<string> GrpsPorts;

    private IContainer components;
    private Button btnInstall;
    private Button btnUninstall;
    internal TextBox tbPort;
    internal Label lblPortNumber;
    internal LinkLabel ConfigureSQLnk;
    internal TextBox SQLServerNameTxt;
    internal Label SQLServerLbl;
    internal TextBox UserNameTxt;
    internal Label SQLUserLbl;
    private CheckBox cbOpenInBrowser;
    private MenuStrip menuStrip1;
    private ToolStripMenuItem databaseToolStripMenuItem;
    private ToolStripMenuItem attachToolStripMenuItem;
    private ToolStripMenuItem restoreToolStripMenuItem;
    private ToolStripMenuItem moveToolStripMenuItem;
    private GroupBox groupBox1;
    private GroupBox groupBox2;
    private ToolStripMenuItem operationsToolStripMenuItem;
    private ToolStripMenuItem migrateViewsFromTariscope443ToolStripMenuItem;
    private ToolStripMenuItem migrateTheCodesToolStripMenuItem;
    private ToolStripMenuItem settingsToolStripMenuItem;
    private ToolStripMenuItem languageToolStripMenuItem;
    private Button btnRestart;
    private ToolStripMenuItem kestrelLoggerToolStripMenuItem;
    private ToolStripMenuItem hTTPSSetupToolStripMenuItem;
    #endregion

    #region  Constructors
    public MainWindow()
    {
      this.HTTPPorts = new List<string>();
      this.HTTPSPorts = new List<string>();
      this.GrpsPorts = new List<string>();
      this.InitializeComponent();
    }
    #endregion

    #region Methods Private
    private void RefreshConnectionFields()
    {
      this.SQLServerNameTxt.Text = this.connectionBuilder.DataSource;
      // With integrated security the UserID is not used, so a localized Windows-user label is
      // shown instead.
      this.UserNameTxt.Text = this.connectionBuilder.IntegratedSecurity ? Resource.WindwosUser : this.connectionBuilder.UserID;
    }

    /// <summary>
    /// Rebuilds HTTPPorts from the text box: "8085,,8086" gives two entries, because empty pieces
    /// are dropped. An empty HTTP list passes only when HTTPS ports exist. The first invalid port
    /// returns false with HTTPPorts holding only the ports before it; this method shows no message
    /// for that case. Last, the stored connection string must reach the server.
    /// </summary>
    private bool ValidateFields()
    {
      this.HTTPPorts.Clear();
      // This local array shares its name with the field, so below, the bare name means the split
      // text and this.HTTPPorts means the list.
      string[] HTTPPorts = this.tbPort.Text.Split(new[] { MainWindow.PORT_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries);
      if (HTTPPorts.Length == 0 && this.HTTPSPorts.Count == 0)
      {
        MessageBox.Show(Resource.EmptyPort, Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
        return false;
      }

      if (HTTPPorts.Length > 0)
      {
        foreach (string p in HTTPPorts)
        {
          if (Utils.Helpers.ValidatePort(p))
          {
            this.HTTPPorts.Add(p);
          }
          else
          {
            return false;
          }
        }
      }

      if (!Utils.Helpers.IsServerConnected(this.connectionBuilder.ConnectionString))
      {
        MessageBox.Show(
            Resource.Cannotconnect,
            Resource.Error,
            MessageBoxButtons.OK,
            MessageBoxIcon.Error);
        return false;
      }

      return true;
    }

    /// <summary>
    /// A Form takes its resources under the "$this" key, other controls under their Name, matching
    /// the keys InitializeComponent uses. Recursion only descends into controls that implement
    /// IContainerControl.
    /// </summary>
    private void ApplyControlResources(ComponentResourceManager resourceManager, Control control)
    {
      if (control is Form)
      {
        resourceManager.ApplyResources(control, "$this");
      }
      else
      {
        resourceManager.ApplyResources(control, control.Name);
      }

      // any child controls, apply resource
      if (control is IContainerControl)
      {
        foreach (Control ctrl in control.Controls)
        {
          this.ApplyControlResources(resourceManager, ctrl);
        }
      }
    }

    private string GetURL()
    {
      if (this.HTTPSPorts.Count > 0)
      {
        return "https://localhost:" + this.HTTPSPorts[0] + "/Home";
      }
      else
      {
        return "http://localhost:" + this.HTTPPorts[0] + "/Home";
      }
    }

    /// <summary>
    /// Validation comes first, so bad input writes nothing and installs nothing. The ports are
    /// saved before the service is started, so the server starts with the new values. The service
    /// is only started after it reports the Stopped status.
    /// </summary>
    private bool Start()
    {
      if (!this.ValidateFields())
      {
        return false;
      }
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        appSetting.Write("Startup", "Http", string.Join(MainWindow.PORT_SEPARATOR, this.HTTPPorts));
        // The executable path is quoted so spaces in the base directory survive, and "Main" is
        // passed as its argument; the service runs as LocalSystem with an empty password.
        ServiceInstallerAPI.InstallService($"\"{KestrelPath}\" Main", MainWindow.SERVICE_NAME, "Tariscope", "LocalSystem", string.Empty, Resource.TSWEBDescription);
        ServiceInstallerAPI.WaitForStatus(SERVICE_NAME, ServiceControllerStatus.Stopped);
        ServiceInstallerAPI.StartService(SERVICE_NAME);

        if (this.cbOpenInBrowser.Checked)
        {
          using (Process cmd = new Process())
          {
            // UseShellExecute with the "open" verb hands the URL to the shell, which opens it in
            // the default browser.
            cmd.StartInfo = new ProcessStartInfo(this.GetURL())
            {
              UseShellExecute = true,
              Verb = "open"
            };
            cmd.Start();
          }
        }

        return true;
      }
    }

    /// <summary>
    /// Each service is stopped, waited on and uninstalled in its own try block. An error on one,
    /// for example a service that is not installed, is shown and the next service is still handled.
    /// The main service comes last.
    /// </summary>
    private void Stop()
    {
      try
      {
        ServiceInstallerAPI.StopService(MainWindow.REPORTER_NAME);
        ServiceInstallerAPI.WaitForStatus(MainWindow.REPORTER_NAME, ServiceControllerStatus.Stopped);
        ServiceInstallerAPI.UnInstallService(MainWindow.REPORTER_NAME);
      }
      catch (Exception ex)
      {
        MessageBox.Show(this, ex.Message, Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
      }

      try
      {
        ServiceInstallerAPI.StopService(MainWindow.SCHEDULER_NAME);
        ServiceInstallerAPI.WaitForStatus(MainWindow.SCHEDULER_NAME, ServiceControllerStatus.Stopped);
        ServiceInstallerAPI.UnInstallService(MainWindow.SCHEDULER_NAME);
      }
      catch (Exception ex)
      {
        MessageBox.Show(this, ex.Message, Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
      }

      try
      {
        ServiceInstallerAPI.StopService(MainWindow.SERVICE_NAME);
        ServiceInstallerAPI.WaitForStatus(MainWindow.SERVICE_NAME, ServiceControllerStatus.Stopped);
        ServiceInstallerAPI.UnInstallService(MainWindow.SERVICE_NAME);
      }
      catch (Exception ex)
      {
        MessageBox.Show(this, ex.Message, Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }
    #endregion

    #region Events Methods
    private void btnInstall_Click(object sender, EventArgs e)
    {
      if (this.Start())
      {
        // Called only after a successful start; the window's close path calls it too.
        ConnectionString.Clean();
        // Yes closes this window, and through FormClosing the whole application.
        if (MessageBox.Show(string.Format(Resource.AppInstalledMsg, this.GetURL()) + "\n" + Resource.AppInstalledClose, "Tariscope", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
        {
          this.Close();
        }
      }
    }

    private void btnUninstall_Click(object sender, EventArgs e)
    {
      this.Stop();
    }

    private void MainWindow_Load(object sender, EventArgs e)
    {
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        // Used only when the key is absent from the settings file.
        string ConnectionStr = appSetting.Read<string>("ConnectionStrings", "DefaultConnection", "Data Source=.;Initial Catalog=Tariscope;Integrated Security=False;MultipleActiveResultSets=True;user id=sa;password=YOUR_PASSWORD;");
        this.connectionBuilder = new SqlConnectionStringBuilder(ConnectionStr);
        this.RefreshConnectionFields();
        // Falls back to 8085 both when the key is missing and when the read yields null.
        this.tbPort.Text = appSetting.Read<string>("Startup", "Http", "8085") ?? "8085";
        this.HTTPPorts.AddRange(this.tbPort.Text.Split(new[] { MainWindow.PORT_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries));
        // HTTPS ports are loaded only when HttpsEnabled is true, so GetURL and ValidateFields see
        // HTTPS only in that case.
        if (appSetting.Read<bool>("Startup", "HttpsEnabled", false))
        {
          this.HTTPSPorts.AddRange((appSetting.Read<string>("Startup", "Https", "") ?? "").Split(new[] { MainWindow.PORT_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries));
        }
      }
    }

    private void ConfigureSQLnk_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        // The dialog language comes from the saved StartLang setting, falling back to the current
        // UI culture when that is null.
        using (SQLConnectionDialog sqlDialog = new SQLConnectionDialog(this.connectionBuilder, appSetting.Read<string>("StartLang", Thread.CurrentThread.CurrentUICulture.Name) ?? Thread.CurrentThread.CurrentUICulture.Name))
        {
          sqlDialog.SetupAndLockCataloge("Tariscope");
          if (sqlDialog.ShowDialog() == DialogResult.OK)
          {
            this.connectionBuilder = sqlDialog.GetConnectionBuilder();
            // Saved at once and not tested here; Install and Restart test the connection later in
            // ValidateFields.
            appSetting.Write("ConnectionStrings", "DefaultConnection", this.connectionBuilder.ToString());
            RefreshConnectionFields();
          }
        }
      }
    }

    private void AttachToolStripMenuItem_Click(object sender, EventArgs e)
    {
      DatabaseUtility.Launch(this, "DatabaseAttach");
    }

    private void RestoreToolStripMenuItem_Click(object sender, EventArgs e)
    {
      DatabaseUtility.Launch(this, "tsDBRestore");
    }

    private void MoveToolStripMenuItem_Click(object sender, EventArgs e)
    {
      DatabaseUtility.Launch(this, "tsMoveDatabase");
    }

    private void MigrateViewsFromTariscope443ToolStripMenuItem_Click(object sender, EventArgs e)
    {
      ViewsMigrateManager viewsMigrate = new ViewsMigrateManager();
      // Migrate runs only when HasOldViews reports something to move; otherwise a warning is
      // shown.
      if (viewsMigrate.HasOldViews())
      {
        viewsMigrate.Migrate();
      }
      else
      {
        MessageBox.Show(Resource.NoViewsFromOld, "Tariscope", MessageBoxButtons.OK, MessageBoxIcon.Warning);
      }
    }

    private void MigrateTheCodesToolStripMenuItem_Click(object sender, EventArgs e)
    {
      MigrateTelephones telephonesCodes = new MigrateTelephones();
      telephonesCodes.ShowDialog(this);
    }

    /// <summary>
    /// A normal close ends the whole application. When NoExit is set, only this window closes and
    /// the flag is cleared.
    /// </summary>
    private void MainWindow_FormClosing(object sender, FormClosingEventArgs e)
    {
      if (this.NoExit == false)
      {
        ConnectionString.Clean();
        // Application.Exit closes every open form, this one too; unhooked first, the handler is
        // not entered again for that close.
        this.FormClosing -= this.MainWindow_FormClosing;
        Application.Exit();
      }
      else
      {
        this.NoExit = false;
      }
    }

    /// <summary>
    /// Sets the new UI culture and reapplies resources to every open form. It then closes this
    /// window with NoExit set, so the application keeps running, saves StartLang, and opens a fresh
    /// MainWindow. That window builds its controls under the new culture and reloads the settings
    /// in its own Load.
    /// </summary>
    private void languageToolStripMenuItem_Click(object sender, EventArgs e)
    {
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        ChangeLanguage langForm = new ChangeLanguage();
        langForm.SetLanguage(Thread.CurrentThread.CurrentUICulture.Name);
        if (langForm.ShowDialog() == DialogResult.OK)
        {
          Thread.CurrentThread.CurrentUICulture = new CultureInfo(langForm.GetSelectedLanguage());
          foreach (Form form in Application.OpenForms)
          {
            ComponentResourceManager resources = new ComponentResourceManager(form.GetType());
            this.ApplyControlResources(resources, form);
          }

          this.NoExit = true;
          this.Close();
          appSetting.Write("StartLang", langForm.GetSelectedLanguage());
          MainWindow newForm = new MainWindow();
          newForm.Show();
        }
      }
    }

    private void btnRestart_Click(object sender, EventArgs e)
    {
      // Errors from Stop are shown but do not block Start, so Restart also works when nothing is
      // installed yet.
      this.Stop();
      if (this.Start())
      {
        if (MessageBox.Show(string.Format(Resource.AppReinstaledMsg, this.GetURL()) + "\n" + Resource.AppInstalledClose, "Tariscope", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
        {
          this.Close();
        }
      }
    }
    #endregion

    private void kestrelLoggerToolStripMenuItem_Click(object sender, EventArgs e)
    {
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        // Logger settings use top-level keys rather than the Startup section; they default to
        // enabled with period 1.
        using (SetupKestrellLogger setup = new SetupKestrellLogger(appSetting.Read<bool>("KestrelLogger", true), appSetting.Read<int>("KestrelLoggerPeriod", 1)))
        {
          if (setup.ShowDialog() == DialogResult.OK)
          {
            appSetting.Write("KestrelLogger", setup.cbEnabled.Checked);
            // The period is stored as the combo box's selected index, not as the item text.
            appSetting.Write("KestrelLoggerPeriod", setup.cbPeriod.SelectedIndex);
          }
        }
      }
    }

    private void hTTPSSetupToolStripMenuItem_Click(object sender, EventArgs e)
    {
      using (AppSettingsStream appSetting = new AppSettingsStream(MainWindow.ConfigPath))
      {
        // Each value has a default for a missing key, for example port "443" and store and
        // location 1.
        HTTPSSetup httpsSetup = new HTTPSSetup(
            appSetting.Read<bool>("Startup", "HttpsEnabled", false),
            appSetting.Read<bool>("Startup", "HttpsRedirect", false),
            appSetting.Read<string>("Startup", "Https", "443"),
            appSetting.Read<string>("Startup", "Host", string.Empty),
            appSetting.Read<string>("Startup", "SSLCertificate", string.Empty),
            appSetting.Read<string>("Startup", "SSLPassword", string.Empty),
            appSetting.Read<int>("Startup", "CertificateStore", 1),
            appSetting.Read<int>("Startup", "StoreLocation", 1),
            appSetting.Read<bool>("Startup", "LoadFromFile", true));
        if (httpsSetup.ShowDialog() == DialogResult.OK)
        {
          appSetting.Write("Startup", "HttpsEnabled", httpsSetup.IsEnabled());
          appSetting.Write("Startup", "HttpsRedirect", httpsSetup.IsRedirection());
          appSetting.Write("Startup", "Https", httpsSetup.GetPorts());
          appSetting.Write("Startup", "SSLCertificate", httpsSetup.GetSSLPath());
          appSetting.Write("Startup", "SSLPassword", httpsSetup.GetSSLPassword());
          appSetting.Write("Startup", "CertificateStore", httpsSetup.GetStore());
          appSetting.Write("Startup", "StoreLocation", httpsSetup.GetStoreLocation());
          appSetting.Write("Startup", "Host", httpsSetup.GetCN());
          appSetting.Write("Startup", "LoadFromFile", httpsSetup.GetLoadFromFile());

          // The list is replaced, not merged, from the same port string just saved, so GetURL
          // follows the new setting without a reload.
          this.HTTPSPorts.Clear();
          this.HTTPSPorts.AddRange(httpsSetup.GetPorts().Split(new[] { MainWindow.PORT_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries));
        }

        // Runs after both OK and Cancel, so a disabled HTTPS setting always leaves the list empty.
        if (!httpsSetup.IsEnabled())
        {
          this.HTTPSPorts.Clear();
        }
      }
    }

    protected override void Dispose(bool disposing)
    {
      // The components container is created only when designer components need it, so it may be
      // null here.
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds the layout. Each control takes its text and placement from resources keyed by its
    /// Name, the same keys ApplyControlResources uses after a language change. All the event
    /// handlers above are wired here, including Load and FormClosing.
    /// </summary>
    private void InitializeComponent()
    {
      ComponentResourceManager resources = new ComponentResourceManager(typeof(MainWindow));
      this.btnInstall = new Button();
      this.btnUninstall = new Button();
      this.cbOpenInBrowser = new CheckBox();
      this.tbPort = new TextBox();
      this.lblPortNumber = new Label();
      this.ConfigureSQLnk = new LinkLabel();
      this.SQLServerNameTxt = new TextBox();
      this.SQLServerLbl = new Label();
      this.UserNameTxt = new TextBox();
      this.SQLUserLbl = new Label();
      this.menuStrip1 = new MenuStrip();
      this.databaseToolStripMenuItem = new ToolStripMenuItem();
      this.attachToolStripMenuItem = new ToolStripMenuItem();
      this.restoreToolStripMenuItem = new ToolStripMenuItem();
      this.moveToolStripMenuItem = new ToolStripMenuItem();
      this.settingsToolStripMenuItem = new ToolStripMenuItem();
      this.languageToolStripMenuItem = new ToolStripMenuItem();
      this.kestrelLoggerToolStripMenuItem = new ToolStripMenuItem();
      this.hTTPSSetupToolStripMenuItem = new ToolStripMenuItem();
      this.operationsToolStripMenuItem = new ToolStripMenuItem();
      this.migrateViewsFromTariscope443ToolStripMenuItem = new ToolStripMenuItem();
      this.migrateTheCodesToolStripMenuItem = new ToolStripMenuItem();
      this.groupBox1 = new GroupBox();
      this.groupBox2 = new GroupBox();
      this.btnRestart = new Button();
      this.menuStrip1.SuspendLayout();
      this.groupBox1.SuspendLayout();
      this.groupBox2.SuspendLayout();
      this.SuspendLayout();
      //
      // btnInstall
      //
      resources.ApplyResources(this.btnInstall, "btnInstall");
      this.btnInstall.Name = "btnInstall";
      this.btnInstall.UseVisualStyleBackColor = true;
      this.btnInstall.Click += new EventHandler(this.btnInstall_Click);
      //
      // btnUninstall
      //
      resources.ApplyResources(this.btnUninstall, "btnUninstall");
      this.btnUninstall.Name = "btnUninstall";
      this.btnUninstall.UseVisualStyleBackColor = true;
      this.btnUninstall.Click += new EventHandler(this.btnUninstall_Click);
      //
      // cbOpenInBrowser
      //
      resources.ApplyResources(this.cbOpenInBrowser, "cbOpenInBrowser");
      this.cbOpenInBrowser.Name = "cbOpenInBrowser";
      this.cbOpenInBrowser.UseVisualStyleBackColor = true;
      //
      // tbPort
      //
      resources.ApplyResources(this.tbPort, "tbPort");
      this.tbPort.Name = "tbPort";
      //
      // lblPortNumber
      //
      resources.ApplyResources(this.lblPortNumber, "lblPortNumber");
      this.lblPortNumber.Name = "lblPortNumber";
      //
      // ConfigureSQLnk
      //
      resources.ApplyResources(this.ConfigureSQLnk, "ConfigureSQLnk");
      this.ConfigureSQLnk.Name = "ConfigureSQLnk";
      this.ConfigureSQLnk.TabStop = true;
      this.ConfigureSQLnk.LinkClicked += new LinkLabelLinkClickedEventHandler(this.ConfigureSQLnk_LinkClicked);
      //
      // SQLServerNameTxt
      //
      resources.ApplyResources(this.SQLServerNameTxt, "SQLServerNameTxt");
      this.SQLServerNameTxt.Name = "SQLServerNameTxt";
      this.SQLServerNameTxt.ReadOnly = true;
      //
      // SQLServerLbl
      //
      resources.ApplyResources(this.SQLServerLbl, "SQLServerLbl");
      this.SQLServerLbl.Name = "SQLServerLbl";
      //
      // UserNameTxt
      //
      resources.ApplyResources(this.UserNameTxt, "UserNameTxt");
      this.UserNameTxt.Name = "UserNameTxt";
      this.UserNameTxt.ReadOnly = true;
      //
      // SQLUserLbl
      //
      resources.ApplyResources(this.SQLUserLbl, "SQLUserLbl");
      this.SQLUserLbl.Name = "SQLUserLbl";
      //
      // menuStrip1
      //
      resources.ApplyResources(this.menuStrip1, "menuStrip1");
      this.menuStrip1.Items.AddRange(new ToolStripItem[] {
        this.databaseToolStripMenuItem,
        this.settingsToolStripMenuItem,
        this.operationsToolStripMenuItem});
      this.menuStrip1.Name = "menuStrip1";
      //
      // databaseToolStripMenuItem
      //
      resources.ApplyResources(this.databaseToolStripMenuItem, "databaseToolStripMenuItem");
      this.databaseToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
        this.attachToolStripMenuItem,
        this.restoreToolStripMenuItem,
        this.moveToolStripMenuItem});
      this.databaseToolStripMenuItem.Name = "databaseToolStripMenuItem";
      //
      // attachToolStripMenuItem
      //
      resources.ApplyResources(this.attachToolStripMenuItem, "attachToolStripMenuItem");
      this.attachToolStripMenuItem.Name = "attachToolStripMenuItem";
      this.attachToolStripMenuItem.Click += new EventHandler(this.AttachToolStripMenuItem_Click);
      //
      // restoreToolStripMenuItem
      //
      resources.ApplyResources(this.restoreToolStripMenuItem, "restoreToolStripMenuItem");
      this.restoreToolStripMenuItem.Name = "restoreToolStripMenuItem";
      this.restoreToolStripMenuItem.Click += new EventHandler(this.RestoreToolStripMenuItem_Click);
      //
      // moveToolStripMenuItem
      //
      resources.ApplyResources(this.moveToolStripMenuItem, "moveToolStripMenuItem");
      this.moveToolStripMenuItem.Name = "moveToolStripMenuItem";
      this.moveToolStripMenuItem.Click += new EventHandler(this.MoveToolStripMenuItem_Click);
      //
      // settingsToolStripMenuItem
      //
      resources.ApplyResources(this.settingsToolStripMenuItem, "settingsToolStripMenuItem");
      this.settingsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
        this.languageToolStripMenuItem,
        this.kestrelLoggerToolStripMenuItem,
        this.hTTPSSetupToolStripMenuItem});
      this.settingsToolStripMenuItem.Name = "settingsToolStripMenuItem";
      //
      // languageToolStripMenuItem
      //
      resources.ApplyResources(this.languageToolStripMenuItem, "languageToolStripMenuItem");
      this.languageToolStripMenuItem.Name = "languageToolStripMenuItem";
      this.languageToolStripMenuItem.Click += new EventHandler(this.languageToolStripMenuItem_Click);
      //
      // kestrelLoggerToolStripMenuItem
      //
      resources.ApplyResources(this.kestrelLoggerToolStripMenuItem, "kestrelLoggerToolStripMenuItem");
      this.kestrelLoggerToolStripMenuItem.Name = "kestrelLoggerToolStripMenuItem";
      this.kestrelLoggerToolStripMenuItem.Click += new EventHandler(this.kestrelLoggerToolStripMenuItem_Click);
      //
      // hTTPSSetupToolStripMenuItem
      //
      resources.ApplyResources(this.hTTPSSetupToolStripMenuItem, "hTTPSSetupToolStripMenuItem");
      this.hTTPSSetupToolStripMenuItem.Name = "hTTPSSetupToolStripMenuItem";
      this.hTTPSSetupToolStripMenuItem.Click += new EventHandler(this.hTTPSSetupToolStripMenuItem_Click);
      //
      // operationsToolStripMenuItem
      //
      resources.ApplyResources(this.operationsToolStripMenuItem, "operationsToolStripMenuItem");
      this.operationsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
        this.migrateViewsFromTariscope443ToolStripMenuItem,
        this.migrateTheCodesToolStripMenuItem});
      this.operationsToolStripMenuItem.Name = "operationsToolStripMenuItem";
      //
      // migrateViewsFromTariscope443ToolStripMenuItem
      //
      resources.ApplyResources(this.migrateViewsFromTariscope443ToolStripMenuItem, "migrateViewsFromTariscope443ToolStripMenuItem");
      this.migrateViewsFromTariscope443ToolStripMenuItem.Name = "migrateViewsFromTariscope443ToolStripMenuItem";
      this.migrateViewsFromTariscope443ToolStripMenuItem.Click += new EventHandler(this.MigrateViewsFromTariscope443ToolStripMenuItem_Click);
      //
      // migrateTheCodesToolStripMenuItem
      //
      resources.ApplyResources(this.migrateTheCodesToolStripMenuItem, "migrateTheCodesToolStripMenuItem");
      this.migrateTheCodesToolStripMenuItem.Name = "migrateTheCodesToolStripMenuItem";
      this.migrateTheCodesToolStripMenuItem.Click += new EventHandler(this.MigrateTheCodesToolStripMenuItem_Click);
      //
      // groupBox1
      //
      resources.ApplyResources(this.groupBox1, "groupBox1");
      this.groupBox1.Controls.Add(this.ConfigureSQLnk);
      this.groupBox1.Controls.Add(this.SQLServerLbl);
      this.groupBox1.Controls.Add(this.UserNameTxt);
      this.groupBox1.Controls.Add(this.SQLServerNameTxt);
      this.groupBox1.Controls.Add(this.SQLUserLbl);
      this.groupBox1.Name = "groupBox1";
      this.groupBox1.TabStop = false;
      //
      // groupBox2
      //
      resources.ApplyResources(this.groupBox2, "groupBox2");
      this.groupBox2.Controls.Add(this.cbOpenInBrowser);
      this.groupBox2.Controls.Add(this.lblPortNumber);
      this.groupBox2.Controls.Add(this.tbPort);
      this.groupBox2.Name = "groupBox2";
      this.groupBox2.TabStop = false;
      //
      // btnRestart
      //
      resources.ApplyResources(this.btnRestart, "btnRestart");
      this.btnRestart.Name = "btnRestart";
      this.btnRestart.UseVisualStyleBackColor = true;
      this.btnRestart.Click += new EventHandler(this.btnRestart_Click);
      //
      // MainWindow
      //
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = AutoScaleMode.Font;
      this.Controls.Add(this.btnRestart);
      this.Controls.Add(this.btnInstall);
      this.Controls.Add(this.groupBox2);
      this.Controls.Add(this.groupBox1);
      this.Controls.Add(this.btnUninstall);
      this.Controls.Add(this.menuStrip1);
      this.FormBorderStyle = FormBorderStyle.FixedDialog;
      this.MainMenuStrip = this.menuStrip1;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "MainWindow";
      this.FormClosing += new FormClosingEventHandler(this.MainWindow_FormClosing);
      this.Load += new EventHandler(this.MainWindow_Load);
      this.menuStrip1.ResumeLayout(false);
      this.menuStrip1.PerformLayout();
      this.groupBox1.ResumeLayout(false);
      this.groupBox1.PerformLayout();
      this.groupBox2.ResumeLayout(false);
      this.groupBox2.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
