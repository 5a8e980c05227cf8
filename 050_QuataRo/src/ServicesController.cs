/*
 * Lets a user install, uninstall, start and stop the Windows service that runs the NetFlow/IpFix
 * collector, and shows that service's state. The host calls Init once, then Show with a NETFLOW:
 * key, which fills the service fields. Show then refreshes the view and starts a timer that calls
 * ShowStatus every 500 ms until Hide stops it. The link handlers act on the service through
 * ServiceInstallerAPI and leave the screen update to the next tick.
 */
using System;
using System.ServiceProcess;
using System.Windows.Forms;
using QuataRo.FlowCollector;
using QuataRo.Shared.Components;
using QuataRo.Shared.Components.UAC;
using Microsoft.VisualBasic;

internal class ServicesController : UserControl, IManagementApplet
{
	string svcType;
	string svcName;
	string svcProfile;
	string svcFullPath;
	string svcDisplayName;
	string svcDescription;
	/// <summary>
	/// When true, the configure link is enabled only while the service is stopped and in no pending
	/// state; Show sets it false, so configure stays enabled.
	/// </summary>
	bool _needStopToConfigure;
	bool _notElevated;
	IManagementHost _host;

	private System.ComponentModel.IContainer components;
	internal Label lblProfileDescr;
	internal Label lblStatusDescr;
	internal Label lblUserAccount;
	internal Label lblPassword;
	internal LinkLabel lnkInstall;
	internal LinkLabel lnkStart;
	internal LinkLabel lnkShowLog;
	internal LinkLabel lnkConfigure;
	internal Label lblProfileName;
	internal Label lblState;
	internal TextBox txtUserAccount;
	internal TextBox txtUserPassword;
	internal Timer tmrRefreshStatus;
	internal CheckBox chkSystemAccount;
	internal Label lblsvcTip;
	internal FrameBar framExecutionControl;
	internal FrameBar FrameBar1;
	internal PictureBox PictureBox1;
	internal Panel pnlCredentials;
	internal Button btnBrowse;
	internal PictureBox picShieldInstall;
	internal LinkLabel lnkRestartProcess;
	internal Panel Panel1;

	public ServicesController()
	{
		InitializeComponent();
	}

	public void Init (IManagementHost host)
	{
		_host = host;

		try
		{
			// Panel1 holds the install and start links, so a non-elevated process sees the restart
			// link instead; if the check throws, both keep their designer visibility.
			_notElevated = !VistaTools.IsElevated();
			if (_notElevated)
			{
				 this.Panel1.Visible = false;
				 this.lnkRestartProcess.Visible = true;
				 picShieldInstall.Image = VistaTools.GetUacShieldImage();
			}
			else
			{
				 this.Panel1.Visible = true;
				 this.lnkRestartProcess.Visible = false;
			}
		}
		catch (Exception) { }
		
	}

	public bool ItemClick(string Key)
	{
		return false;	// not implemented
	}
	public bool PopupMenu(string Key)
	{
		return false;	// not implemented
	}
	public bool ToolbarPressed(string Key)
	{
		// Upper-casing makes the match case-insensitive; only REFRESH is handled and returns true,
		// and any other key returns false.
		if (Strings.UCase(Key) == "REFRESH")
			ShowStatus();
		else
			return false;
		return true;
	}

	public bool CanProcess(string Key)
	{
		// Uses the same prefix test as Show, so every key accepted here fills the service fields
		// there.
		return Key.StartsWith("NETFLOW:");
	}

	public bool CanHide()
	{
		return true;
	}

	public bool Show(string key)
	{
		if (key.StartsWith("NETFLOW:"))
		{
			svcType = "NETFLOW";
			svcName = string.Format("FLOWCOLLECTOR.{0}", "standalone");
			svcProfile = "standalone";
			// The executable path is quoted so spaces in the folder survive, and the profile
			// follows as an argument, e.g. "<app folder>\FlowCollector.exe" standalone.
			svcFullPath = string.Format("\"{0}\" {1}", System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "FlowCollector.exe"), svcProfile);
			svcDisplayName = "QuataRo NetFlow/IpFix Collector";
			svcDescription = Applets.NetFlowDescription;
			lblsvcTip.Text = Applets.NetFlowTip;
			_needStopToConfigure = false;
		}

		// The first status is drawn before the timer starts, so the view is current before the
		// first 500 ms tick.
		ShowStatus();
		RestoreState();
		tmrRefreshStatus.Start();
		return true;
	}

	public bool Hide()
	{
		SaveState();
		tmrRefreshStatus.Stop();
		return false;
	}

	public bool IsSearchSupported()
	{
		return false;
	}
	public bool StartSearch(string searchText)
	{
		return true;	// handled
	}

	void SaveState()
	{
		// nothing to do
	}

	void RestoreState()
	{
		// nothing to do
	}

	private void lnkStart_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
	{
		// Works as a toggle: a running service is stopped, anything else is started; only start
		// errors are caught and shown in a message box.
		if (ServiceInstallerAPI.IsServiceRunning(svcName))
			ServiceInstallerAPI.StopService(svcName);
		else
		{
			try
			{
				ServiceInstallerAPI.StartService(svcName);
			}
			catch (Exception ex)
			{
				Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, null);
			}
		}
	}

	private void lnkInstall_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
	{
		if (ServiceInstallerAPI.IsServiceInstalled(svcName))
		{
			if (Interaction.MsgBox(Applets.UninstallServiceQuestion, MsgBoxStyle.YesNo, null) == MsgBoxResult.Yes)
				ServiceInstallerAPI.UnInstallService(svcName);
		}
		else
		{
			string account = null;
			string password = null;
			// The system checkbox or an account typed as LocalSystem in any case passes null
			// account and password; any other account is first granted the logon-as-service right.
			if (!chkSystemAccount.Checked && string.Compare(txtUserAccount.Text, "Localsystem", true) != 0)
			{
				WindowsAccountRights.SetLogonAsServicePrivelege(txtUserAccount.Text);
				account = txtUserAccount.Text;
				password = txtUserPassword.Text;
			}
			ServiceInstallerAPI.InstallService(svcFullPath, svcName, svcDisplayName, account, password, svcDescription);
		}
	}

	private void tmrRefreshStatus_Tick(Object sender, EventArgs e)
	{
		ShowStatus();
	}

	void ShowStatus()
	{
		lblProfileName.Text = svcProfile;
		lblProfileDescr.Visible = svcProfile.Length > 0;

		// A status of -1 stands for a service that is not installed.
		var st = ServiceInstallerAPI.ServiceStatus(svcName);
		string state = null;
		switch (st)
		{
			case ServiceControllerStatus.Stopped:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStopped;
				break;

			case ServiceControllerStatus.StopPending:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStopPending;
				break;

			case ServiceControllerStatus.Running:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateRunning;
				break;

			case ServiceControllerStatus.StartPending:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStartPending;
				break;

			case ServiceControllerStatus.Paused:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StatePaused;
				break;

			case ServiceControllerStatus.PausePending:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StatePausePending;
				break;

			case ServiceControllerStatus.ContinuePending:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateContinuePending;
				break;

			// Only a value outside the named states reaches here, such as -1, and only then can
			// the account choice be edited again.
			default:
				state = QuataRo.Shared.Components.My.Resources.ServiceControl.StateNotInstalled;
				chkSystemAccount.Enabled = true;
				pnlCredentials.Enabled = !chkSystemAccount.Checked;
				break;
		}

		// For an installed service the account is read back, and the checkbox is ticked only for
		// an exact, case-sensitive "LocalSystem", unlike the case-insensitive test at install.
		if (st != (ServiceControllerStatus)(-1))
		{
			pnlCredentials.Enabled = false;		// can't update it if service is already installed
			chkSystemAccount.Enabled = false;	// same here
			txtUserAccount.Text = ServiceInstallerAPI.GetServiceUsername(svcName);
			chkSystemAccount.Checked = string.Compare(txtUserAccount.Text, "LocalSystem", StringComparison.Ordinal) == 0;
		}

		lblState.Text = state;
		// wait ends up true only outside the four pending states; e.g. during StartPending it
		// stays false and both service links are disabled until a later tick.
		bool wait = false;
		if (st != ServiceControllerStatus.ContinuePending && st != ServiceControllerStatus.StopPending && st != ServiceControllerStatus.StartPending && st != ServiceControllerStatus.PausePending)
			wait = true;

		lnkStart.Text = st == ServiceControllerStatus.Running ? QuataRo.Shared.Components.My.Resources.ServiceControl.ServiceStop : QuataRo.Shared.Components.My.Resources.ServiceControl.ServiceStart;
		lnkInstall.Text = st == (ServiceControllerStatus)(-1) ? QuataRo.Shared.Components.My.Resources.ServiceControl.ServiceInstall : QuataRo.Shared.Components.My.Resources.ServiceControl.ServiceUninstall;

		// Install or uninstall needs a service that is not running and not pending; start or stop
		// needs an installed service that is not pending.
		lnkInstall.Enabled = wait && st != ServiceControllerStatus.Running;
		lnkStart.Enabled = wait && st != (ServiceControllerStatus)(-1);
		lnkConfigure.Enabled = !_needStopToConfigure || (st != ServiceControllerStatus.Running && wait);
	}

	private void chkSystemAccount_CheckedChanged(object sender, EventArgs e)
	{
		pnlCredentials.Enabled = !chkSystemAccount.Checked;
	}

	private void lnkShowLog_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
	{
		try
		{
			// Builds a host node key, e.g. NETFLOW and standalone give NETFLOWHISTORY:standalone;
			// any host exception is swallowed.
			string key = svcType + "HISTORY" + (svcProfile.Length > 0 ? ":" + svcProfile : "");
			_host.SelectNode(key);
		}
		catch { }
	}

	private void lnkConfigure_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
	{
		try
		{
			// Same key pattern as the log link, e.g. NETFLOWCONFIG:standalone.
			_host.SelectNode(svcType + "CONFIG" + (svcProfile.Length > 0 ? ":" + svcProfile : ""));
		}
		catch { }
	}

	private void txtUserPassword_Enter(object sender, EventArgs e)
	{
		txtUserPassword.SelectAll();
	}

	private void btnBrowse_Click(object sender, EventArgs e)
	{
		// seems no native directive for the domain/user finding
		// DirectoryServices is needed to browse the Active Directory but not available in CF
	 }

	private void lnkRestartProcess_LinkClicked(Object sender, LinkLabelLinkClickedEventArgs e)
	{
		VistaTools.RestartElevated();
	}

	[System.Diagnostics.DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		// components owns the refresh timer, so disposing it stops the ticks.
		if (disposing && components != null)
			components.Dispose();
		base.Dispose(disposing);
	}

	/// <summary>
	/// Lays out the controls; the checkbox starts checked, and the timer is given a 500 ms interval
	/// but is only started by Show.
	/// </summary>
	private void InitializeComponent()
	{
		components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ServicesController));
		lblProfileDescr = new Label();
		lblStatusDescr = new Label();
		lblUserAccount = new Label();
		lblPassword = new Label();
		lnkInstall = new LinkLabel();
		lnkStart = new LinkLabel();
		lnkShowLog = new LinkLabel();
		lnkConfigure = new LinkLabel();
		lblProfileName = new Label();
		lblState = new Label();
		txtUserAccount = new TextBox();
		txtUserPassword = new TextBox();
		tmrRefreshStatus = new Timer(components);
		chkSystemAccount = new CheckBox();
		pnlCredentials = new Panel();
		btnBrowse = new Button();
		lblsvcTip = new Label();
		PictureBox1 = new PictureBox();
		FrameBar1 = new FrameBar();
		framExecutionControl = new FrameBar();
		picShieldInstall = new PictureBox();
		lnkRestartProcess = new LinkLabel();
		Panel1 = new Panel();
		pnlCredentials.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)PictureBox1).BeginInit();
		((System.ComponentModel.ISupportInitialize)picShieldInstall).BeginInit();
		Panel1.SuspendLayout();
		this.SuspendLayout();

		resources.ApplyResources(lblProfileDescr, "lblProfileDescr");
		lblProfileDescr.Name = "lblProfileDescr";

		resources.ApplyResources(lblStatusDescr, "lblStatusDescr");
		lblStatusDescr.Name = "lblStatusDescr";

		resources.ApplyResources(lblUserAccount, "lblUserAccount");
		lblUserAccount.Name = "lblUserAccount";

		resources.ApplyResources(lblPassword, "lblPassword");
		lblPassword.Name = "lblPassword";

		resources.ApplyResources(lnkInstall, "lnkInstall");
		lnkInstall.Name = "lnkInstall";
		lnkInstall.TabStop = true;
		lnkInstall.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkInstall_LinkClicked);

		resources.ApplyResources(lnkStart, "lnkStart");
		lnkStart.Name = "lnkStart";
		lnkStart.TabStop = true;
		lnkStart.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkStart_LinkClicked);

		resources.ApplyResources(lnkShowLog, "lnkShowLog");
		lnkShowLog.Name = "lnkShowLog";
		lnkShowLog.TabStop = true;
		lnkShowLog.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkShowLog_LinkClicked);

		resources.ApplyResources(lnkConfigure, "lnkConfigure");
		lnkConfigure.Name = "lnkConfigure";
		lnkConfigure.TabStop = true;
		lnkConfigure.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkConfigure_LinkClicked);

		resources.ApplyResources(lblProfileName, "lblProfileName");
		lblProfileName.Name = "lblProfileName";

		resources.ApplyResources(lblState, "lblState");
		lblState.Name = "lblState";

		resources.ApplyResources(txtUserAccount, "txtUserAccount");
		txtUserAccount.Name = "txtUserAccount";

		resources.ApplyResources(txtUserPassword, "txtUserPassword");
		txtUserPassword.Name = "txtUserPassword";
		txtUserPassword.UseSystemPasswordChar = true;
		txtUserPassword.Enter += new EventHandler(txtUserPassword_Enter);

		tmrRefreshStatus.Interval = 500;
		tmrRefreshStatus.Tick += new EventHandler(tmrRefreshStatus_Tick);

		resources.ApplyResources(chkSystemAccount, "chkSystemAccount");
		chkSystemAccount.Checked = true;
		chkSystemAccount.CheckState = CheckState.Checked;
		chkSystemAccount.Name = "chkSystemAccount";
		chkSystemAccount.UseVisualStyleBackColor = true;
		chkSystemAccount.CheckedChanged += new EventHandler(chkSystemAccount_CheckedChanged);

		pnlCredentials.Controls.Add(btnBrowse);
		pnlCredentials.Controls.Add(txtUserAccount);
		pnlCredentials.Controls.Add(lblUserAccount);
		pnlCredentials.Controls.Add(txtUserPassword);
		pnlCredentials.Controls.Add(lblPassword);
		resources.ApplyResources(pnlCredentials, "pnlCredentials");
		pnlCredentials.Name = "pnlCredentials";

		resources.ApplyResources(btnBrowse, "btnBrowse");
		btnBrowse.Name = "btnBrowse";
		btnBrowse.UseVisualStyleBackColor = true;
		btnBrowse.Click += new EventHandler(btnBrowse_Click);

		resources.ApplyResources(lblsvcTip, "lblsvcTip");
		lblsvcTip.Name = "lblsvcTip";

		resources.ApplyResources(PictureBox1, "PictureBox1");
		PictureBox1.Name = "PictureBox1";
		PictureBox1.TabStop = false;

		resources.ApplyResources(FrameBar1, "FrameBar1");
		FrameBar1.Name = "FrameBar1";
		FrameBar1.TabStop = false;

		resources.ApplyResources(framExecutionControl, "framExecutionControl");
		framExecutionControl.Name = "framExecutionControl";
		framExecutionControl.TabStop = false;

		resources.ApplyResources(picShieldInstall, "picShieldInstall");
		picShieldInstall.Name = "picShieldInstall";
		picShieldInstall.TabStop = false;

		resources.ApplyResources(lnkRestartProcess, "lnkRestartProcess");
		lnkRestartProcess.Name = "lnkRestartProcess";
		lnkRestartProcess.TabStop = true;
		lnkRestartProcess.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkRestartProcess_LinkClicked);

		resources.ApplyResources(Panel1, "Panel1");
		Panel1.Controls.Add(lnkInstall);
		Panel1.Controls.Add(lnkStart);
		Panel1.Name = "Panel1";

		resources.ApplyResources(this, "$this");
		this.AutoScaleMode = AutoScaleMode.Font;
		this.BackColor = System.Drawing.SystemColors.ButtonFace;
		this.Controls.Add(Panel1);
		this.Controls.Add(lnkRestartProcess);
		this.Controls.Add(picShieldInstall);
		this.Controls.Add(PictureBox1);
		this.Controls.Add(FrameBar1);
		this.Controls.Add(framExecutionControl);
		this.Controls.Add(lblsvcTip);
		this.Controls.Add(pnlCredentials);
		this.Controls.Add(chkSystemAccount);
		this.Controls.Add(lblState);
		this.Controls.Add(lblProfileName);
		this.Controls.Add(lnkConfigure);
		this.Controls.Add(lnkShowLog);
		this.Controls.Add(lblStatusDescr);
		this.Controls.Add(lblProfileDescr);
		this.Name = "ServicesController";
		pnlCredentials.ResumeLayout(false);
		pnlCredentials.PerformLayout();
		((System.ComponentModel.ISupportInitialize)PictureBox1).EndInit();
		((System.ComponentModel.ISupportInitialize)picShieldInstall).EndInit();
		Panel1.ResumeLayout(false);
		Panel1.PerformLayout();
		this.ResumeLayout(false);
		this.PerformLayout();
	}
}
