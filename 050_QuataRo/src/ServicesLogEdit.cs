/*
 * Shows the end of a collector log file in a read-only rich text box and keeps it current while
 * the file grows. The host calls Init first, then Show with a key; for NETFLOWHISTORY keys Show
 * sets the log file, and in every case it points the file watcher at the file, adds toolbar
 * buttons and loads the text. Hide stops the watcher and removes those buttons. RefreshList does
 * all reading: a full reload takes at most the last ShowMaxSize bytes, while watcher events append
 * only the bytes past LastLogSize. Menu items and toolbar keys lead into the same refresh, clear
 * and folder actions.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using QuataRo.Shared.Dialogs;
using FlowCollector.Applets;
using Resource = QuataRo.FlowCollector.Applets;


internal class ServicesLogEdit : UserControl, IManagementApplet
{
	private IManagementHost AppSettings;
	/// <summary>
	/// Byte cap for a full reload: a 1,000,000-byte file is read from offset 360,000.
	/// </summary>
	private const long ShowMaxSize = 640000;
	private string LogPath;
	private string LogFile;
	/// <summary>
	/// File length at the last read; append reads start from this offset.
	/// </summary>
	private long LastLogSize;
	private RichTextBoxFinder LogFinder;
	private string CurrentMenuKey;

	private System.ComponentModel.IContainer components;
	internal System.Windows.Forms.RichTextBox txtLog;
	internal System.Windows.Forms.ContextMenuStrip mnuLogPopupMenu;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupRefresh;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupCopy;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupSave;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupFind;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupConfiguration;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupClearLog;
	internal System.IO.FileSystemWatcher fsWatch;
	internal System.Windows.Forms.Label lblNoInfo;
	internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
	internal System.Windows.Forms.ToolStripMenuItem mnuPopupHighlighting;
	internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;

	public ServicesLogEdit()
	{
		// This call is required by the Windows Form Designer.
		InitializeComponent();
	}

	#region "IManagementApplet"
	public void Init(IManagementHost host)
	{
		AppSettings = host;
		LogPath = CollectorCommonPath.GetCollectorCommonFolder();
	}

	public bool ItemClick(string Key)
	{
		return false;
	}

	public bool PopupMenu(string Key)
	{
		CurrentMenuKey = Key;
		return false;
	}

	public bool ToolbarPressed(string Key)
	{
		// Keys match case-insensitively; any key not listed here returns false.
		switch (Key.ToUpperInvariant())
		{
			case "REFRESH":
				this.RefreshList();
				break;
			case "CLEARLOG":
				// Goes through the same confirmation prompt as the context menu item.
				this.Clear_Click(null, new EventArgs());
				break;
			case "SHOWFOLDER":
				this.ShowFolder();
				break;
			default:
				return false;
		}
		return true;
	}

	public bool TreeAfterLabelEdit(string Key, ref int Cancel, string NewString)
	{
		return false;
	}

	public bool TreeBeforeLabelEdit(string Key, string Cancel)
	{
		return false;
	}

	public bool CanProcess(string Key)
	{
		if (Key.StartsWith("NETFLOWHISTORY"))
		{
			return true;
		}
		return false;
	}

	public bool CanHide()
	{
		return true;
	}
	#endregion

	#region "ISearchableForm"
	public bool IsSearchSupported()
	{
		return true;
	}

	public bool StartSearch(string searchText)
	{
		// Reverse search over the range from 0 to the caret, so it selects the last match before
		// the caret and leaves later text alone.
		this.txtLog.Find(searchText, 0, this.txtLog.SelectionStart, RichTextBoxFinds.Reverse);
		return true;
	}
	#endregion

	#region "Protected methods"

	public bool Show(string key)
	{
		// file to watch
		if (key.StartsWith("NETFLOWHISTORY"))
		{
			// Other keys leave LogFile as it was.
			LogFile = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "NetFlowCollector", string.Format(@"{0}.log", "standalone"));
		}
		// start file watcher
		fsWatch.Path = Path.GetDirectoryName(LogFile);
		// Filtering on the file name limits Changed events to this one file.
		fsWatch.Filter = Path.GetFileName(LogFile);
		fsWatch.EnableRaisingEvents = true;
		// add custom buttons & menu items
		AppSettings.AddButton("SEP", "", ManagementButtonTypeEnum.Splitter);
		AppSettings.AddButton("CLEARLOG", Resource.ClearServiceLog, ManagementButtonTypeEnum.ButtonText);
		AppSettings.AddButton("SHOWFOLDER", Resource.OpenThisLogFolder, ManagementButtonTypeEnum.Button);
		// refresh list
		RefreshList();
		RestoreState();
		return true;
	}

	public bool Hide()
	{
		// Exceptions are swallowed so a failure partway does not stop the rest of Hide. Buttons
		// are removed in reverse order of how Show added them.
		try
		{
			fsWatch.EnableRaisingEvents = false;
			if (this.LogFinder != null)
			{
				this.LogFinder.Dispose();
				this.LogFinder = null;
			}
			SaveState();
			AppSettings.RemoveButton("SHOWFOLDER");
			AppSettings.RemoveButton("CLEARLOG");
			AppSettings.RemoveButton("SEP");
		}
		catch
		{
		}
		return false;
	}

	private void SaveState()
	{
	}

	private void RestoreState()
	{
	}

	#endregion

	#region "Service methods"

	private void RefreshList(bool AppendOnly = false)
	{
		// True when the caret is on the last line; only then is the caret moved to the new end
		// after loading, so a reader scrolled further up keeps their place.
		bool SeekToEnd = this.txtLog.GetLineFromCharIndex(txtLog.SelectionStart) == this.txtLog.GetLineFromCharIndex(txtLog.TextLength);
		try
		{
			byte[] Data;
			using (FileStream fs = File.Open(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				if (AppendOnly)
				{
					// The file grew or stayed the same, so only the new bytes are read.
					if (fs.Length >= LastLogSize)
					{
						fs.Seek(LastLogSize, SeekOrigin.Begin);
					}
					else
					{
						// The file shrank, as after clearing, so this becomes a capped full reload
						// and the box is emptied first.
						if (fs.Length > ShowMaxSize)
						{
							fs.Seek(fs.Length - ShowMaxSize, SeekOrigin.Begin);
						}
						AppendOnly = false;
					}
				}
				else if (fs.Length > ShowMaxSize)
				{
					fs.Seek(fs.Length - ShowMaxSize, SeekOrigin.Begin);
				}
				Data = new byte[Convert.ToInt32(fs.Length - fs.Position) + 1];
				fs.Read(Data, 0, Data.Length);
				// Saved for the next append read.
				LastLogSize = fs.Length;
			}
			if (AppendOnly == false)
			{
				txtLog.ResetText();
			}
			// Bytes are decoded with the system default code page.
			txtLog.AppendText(Encoding.Default.GetString(Data));
			if (SeekToEnd == true)
			{
				txtLog.SelectionStart = txtLog.TextLength;
			}
			lblNoInfo.Visible = false;
		}
		catch (Exception e)
		{
			// On any read error the box keeps its old text and the label shows the reason.
			lblNoInfo.Text = Resource.ServiceLogNoLogFile + "\r\n" + e.Message;
			lblNoInfo.Visible = true;
		}
	}

	private void ShowFolder()
	{
		string FileName = Path.GetDirectoryName(LogFile);
		try
		{
			// Starting a directory path opens it in the shell; errors are ignored.
			System.Diagnostics.Process.Start(FileName);
		}
		catch
		{
		}
	}

	#endregion

	#region "WinForms sutff"

	/// <summary>
	/// SynchronizingObject is set to this control, so this handler runs on the UI thread and can
	/// update the text box.
	/// </summary>
	private void fsWatch_Changed(object sender, FileSystemEventArgs e)
	{
		RefreshList(true);
	}

	private void Refresh_Click(object sender, EventArgs e)
	{
		RefreshList();
	}

	private void Copy_Click(object sender, EventArgs e)
	{
		try
		{
			txtLog.Copy();
		}
		catch
		{
		}
	}

	private void Save_Click(object sender, EventArgs e)
	{
		// save
		using (SaveFileDialog dlg = new SaveFileDialog { Filter = Resource.RTFFilesMask })
		{
			if (dlg.ShowDialog() != DialogResult.OK)
			{
				return;
			}
			try
			{
				txtLog.SaveFile(dlg.FileName);
			}
			catch (Exception ex)
			{
				Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, null);
			}
		}
	}

	private void Clear_Click(object sender, EventArgs e)
	{
		if (MessageBox.Show(Resource.ClearLogQuestion, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
		{
			// clear logfile
			try
			{
				// Turned off so this method's own write does not trigger an append refresh; the
				// finally block turns it back on even if the write fails.
				fsWatch.EnableRaisingEvents = false;
				// Replaces the whole file with one line; the current time fills the {0} slot of
				// the resource text.
				File.WriteAllBytes(LogFile, Encoding.Default.GetBytes(string.Format(Resource.ClearLogMessage + "\r\n", DateTime.Now)));
				RefreshList();
			}
			catch (Exception ex)
			{
				QuataRo.Shared.Dialogs.GlobalErrorHandler.ShowExceptionMessage(ex);
			}
			finally
			{
				fsWatch.EnableRaisingEvents = true;
			}
		}
	}

	// Font kivlasztasa
	private void ConfigureFont_Click(object sender, EventArgs e)
	{
		using (FontDialog DLG = new FontDialog { Font = this.txtLog.Font })
		{
			if (DLG.ShowDialog() == DialogResult.OK)
			{
				this.txtLog.Font = DLG.Font;
			}
		}
	}

	// Find
	private void Find_Click(object sender, EventArgs e)
	{
		// Made once and reused; Hide disposes it and clears this field.
		if (this.LogFinder == null)
		{
			this.LogFinder = new RichTextBoxFinder(this.txtLog);
		}
		this.LogFinder.Show(this.ParentForm);
	}

	#endregion

	#region "Designer"

	[System.Diagnostics.DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	[System.Diagnostics.DebuggerStepThrough]
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ServicesLogEdit));
		this.txtLog = new System.Windows.Forms.RichTextBox();
		this.mnuLogPopupMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
		this.mnuPopupCopy = new System.Windows.Forms.ToolStripMenuItem();
		this.mnuPopupFind = new System.Windows.Forms.ToolStripMenuItem();
		this.mnuPopupSave = new System.Windows.Forms.ToolStripMenuItem();
		this.mnuPopupRefresh = new System.Windows.Forms.ToolStripMenuItem();
		this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
		this.mnuPopupHighlighting = new System.Windows.Forms.ToolStripMenuItem();
		this.mnuPopupConfiguration = new System.Windows.Forms.ToolStripMenuItem();
		this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
		this.mnuPopupClearLog = new System.Windows.Forms.ToolStripMenuItem();
		this.fsWatch = new System.IO.FileSystemWatcher();
		this.lblNoInfo = new System.Windows.Forms.Label();
		this.mnuLogPopupMenu.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)this.fsWatch).BeginInit();
		this.SuspendLayout();
		// 
		// txtLog
		// 
		this.txtLog.ContextMenuStrip = this.mnuLogPopupMenu;
		resources.ApplyResources(this.txtLog, "txtLog");
		this.txtLog.HideSelection = false;
		this.txtLog.Name = "txtLog";
		this.txtLog.ReadOnly = true;
		// 
		// mnuLogPopupMenu
		// 
		this.mnuLogPopupMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.mnuPopupCopy,
			this.mnuPopupFind,
			this.mnuPopupSave,
			this.mnuPopupRefresh,
			this.ToolStripSeparator1,
			this.mnuPopupHighlighting,
			this.mnuPopupConfiguration,
			this.ToolStripSeparator2,
			this.mnuPopupClearLog});
		this.mnuLogPopupMenu.Name = "mnuLogPopupMenu";
		resources.ApplyResources(this.mnuLogPopupMenu, "mnuLogPopupMenu");
		// 
		// mnuPopupCopy
		// 
		this.mnuPopupCopy.Image = QuataRo.FlowCollector.ActionIcons.copy;
		this.mnuPopupCopy.Name = "mnuPopupCopy";
		resources.ApplyResources(this.mnuPopupCopy, "mnuPopupCopy");
		this.mnuPopupCopy.Click += new System.EventHandler(this.Copy_Click);
		// 
		// mnuPopupFind
		// 
		this.mnuPopupFind.Image = QuataRo.FlowCollector.ActionIcons.search;
		this.mnuPopupFind.Name = "mnuPopupFind";
		resources.ApplyResources(this.mnuPopupFind, "mnuPopupFind");
		this.mnuPopupFind.Click += new System.EventHandler(this.Find_Click);
		// 
		// mnuPopupSave
		// 
		this.mnuPopupSave.Image = QuataRo.FlowCollector.ActionIcons.save;
		this.mnuPopupSave.Name = "mnuPopupSave";
		resources.ApplyResources(this.mnuPopupSave, "mnuPopupSave");
		this.mnuPopupSave.Click += new System.EventHandler(this.Save_Click);
		// 
		// mnuPopupRefresh
		// 
		this.mnuPopupRefresh.Image = QuataRo.FlowCollector.ActionIcons.refresh2;
		this.mnuPopupRefresh.Name = "mnuPopupRefresh";
		resources.ApplyResources(this.mnuPopupRefresh, "mnuPopupRefresh");
		this.mnuPopupRefresh.Click += new System.EventHandler(this.Refresh_Click);
		// 
		// ToolStripSeparator1
		// 
		this.ToolStripSeparator1.Name = "ToolStripSeparator1";
		resources.ApplyResources(this.ToolStripSeparator1, "ToolStripSeparator1");
		// 
		// mnuPopupHighlighting
		// 
		this.mnuPopupHighlighting.Name = "mnuPopupHighlighting";
		resources.ApplyResources(this.mnuPopupHighlighting, "mnuPopupHighlighting");
		// 
		// mnuPopupConfiguration
		// 
		this.mnuPopupConfiguration.Name = "mnuPopupConfiguration";
		resources.ApplyResources(this.mnuPopupConfiguration, "mnuPopupConfiguration");
		this.mnuPopupConfiguration.Click += new System.EventHandler(this.ConfigureFont_Click);
		// 
		// ToolStripSeparator2
		// 
		this.ToolStripSeparator2.Name = "ToolStripSeparator2";
		resources.ApplyResources(this.ToolStripSeparator2, "ToolStripSeparator2");
		// 
		// mnuPopupClearLog
		// 
		this.mnuPopupClearLog.Name = "mnuPopupClearLog";
		resources.ApplyResources(this.mnuPopupClearLog, "mnuPopupClearLog");
		this.mnuPopupClearLog.Click += new System.EventHandler(this.Clear_Click);
		// 
		// fsWatch
		// 
		this.fsWatch.EnableRaisingEvents = true;
		this.fsWatch.NotifyFilter = System.IO.NotifyFilters.LastWrite;
		this.fsWatch.SynchronizingObject = this;
		this.fsWatch.Changed += new System.IO.FileSystemEventHandler(this.fsWatch_Changed);
		// 
		// lblNoInfo
		// 
		resources.ApplyResources(this.lblNoInfo, "lblNoInfo");
		this.lblNoInfo.Name = "lblNoInfo";
		// 
		// ServicesLogEdit
		// 
		resources.ApplyResources(this, "$this");
		this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		this.Controls.Add(this.lblNoInfo);
		this.Controls.Add(this.txtLog);
		this.Name = "ServicesLogEdit";
		this.mnuLogPopupMenu.ResumeLayout(false);
		((System.ComponentModel.ISupportInitialize)this.fsWatch).EndInit();
		this.ResumeLayout(false);
	}

	#endregion
}
