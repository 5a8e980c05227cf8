<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMoveDatabase
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMoveDatabase))
		Me.pnlProcessControl = New System.Windows.Forms.TableLayoutPanel()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.mnuListPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
		Me.txtNewPath = New System.Windows.Forms.TextBox()
		Me.lblProgress = New System.Windows.Forms.Label()
		Me.lblDatabaseName = New System.Windows.Forms.Label()
		Me.pnlStatus = New System.Windows.Forms.Panel()
		Me.lblProgress2 = New System.Windows.Forms.Label()
		Me.lblDescription = New System.Windows.Forms.Label()
		Me.cmbDatabaseName = New System.Windows.Forms.ComboBox()
		Me.lstFilenamesUsed = New System.Windows.Forms.ListView()
		Me.colFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colFileSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.lblDatabaseFiles = New System.Windows.Forms.Label()
		Me.lblNewPath = New System.Windows.Forms.Label()
		Me.cmdBrowse = New System.Windows.Forms.Button()
		Me.picProgress = New System.Windows.Forms.PictureBox()
		Me.pnlProcessControl.SuspendLayout()
		Me.mnuListPopup.SuspendLayout()
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlStatus.SuspendLayout()
		CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'pnlProcessControl
		'
		resources.ApplyResources(Me.pnlProcessControl, "pnlProcessControl")
		Me.pnlProcessControl.Controls.Add(Me.cmdOK, 0, 0)
		Me.pnlProcessControl.Controls.Add(Me.cmdCancel, 1, 0)
		Me.pnlProcessControl.Name = "pnlProcessControl"
		'
		'cmdOK
		'
		resources.ApplyResources(Me.cmdOK, "cmdOK")
		Me.cmdOK.Name = "cmdOK"
		'
		'cmdCancel
		'
		resources.ApplyResources(Me.cmdCancel, "cmdCancel")
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Name = "cmdCancel"
		'
		'mnuListPopup
		'
		Me.mnuListPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.RemoveToolStripMenuItem})
		Me.mnuListPopup.Name = "mnuListPopup"
		resources.ApplyResources(Me.mnuListPopup, "mnuListPopup")
		'
		'AddToolStripMenuItem
		'
		Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
		resources.ApplyResources(Me.AddToolStripMenuItem, "AddToolStripMenuItem")
		'
		'RemoveToolStripMenuItem
		'
		Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
		resources.ApplyResources(Me.RemoveToolStripMenuItem, "RemoveToolStripMenuItem")
		'
		'ErrorProvider1
		'
		Me.ErrorProvider1.ContainerControl = Me
		'
		'txtNewPath
		'
		Me.txtNewPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.txtNewPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
		Me.ErrorProvider1.SetIconPadding(Me.txtNewPath, CType(resources.GetObject("txtNewPath.IconPadding"), Integer))
		resources.ApplyResources(Me.txtNewPath, "txtNewPath")
		Me.txtNewPath.Name = "txtNewPath"
		'
		'lblProgress
		'
		resources.ApplyResources(Me.lblProgress, "lblProgress")
		Me.lblProgress.AutoEllipsis = True
		Me.lblProgress.Name = "lblProgress"
		'
		'lblDatabaseName
		'
		resources.ApplyResources(Me.lblDatabaseName, "lblDatabaseName")
		Me.lblDatabaseName.Name = "lblDatabaseName"
		'
		'pnlStatus
		'
		resources.ApplyResources(Me.pnlStatus, "pnlStatus")
		Me.pnlStatus.Controls.Add(Me.lblProgress2)
		Me.pnlStatus.Controls.Add(Me.lblProgress)
		Me.pnlStatus.Name = "pnlStatus"
		'
		'lblProgress2
		'
		Me.lblProgress2.AutoEllipsis = True
		resources.ApplyResources(Me.lblProgress2, "lblProgress2")
		Me.lblProgress2.Name = "lblProgress2"
		'
		'lblDescription
		'
		resources.ApplyResources(Me.lblDescription, "lblDescription")
		Me.lblDescription.Name = "lblDescription"
		'
		'cmbDatabaseName
		'
		Me.cmbDatabaseName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDatabaseName.FormattingEnabled = True
		resources.ApplyResources(Me.cmbDatabaseName, "cmbDatabaseName")
		Me.cmbDatabaseName.Name = "cmbDatabaseName"
		'
		'lstFilenamesUsed
		'
		resources.ApplyResources(Me.lstFilenamesUsed, "lstFilenamesUsed")
		Me.lstFilenamesUsed.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileName, Me.colFileSize})
		Me.lstFilenamesUsed.HideSelection = False
		Me.lstFilenamesUsed.Name = "lstFilenamesUsed"
		Me.lstFilenamesUsed.UseCompatibleStateImageBehavior = False
		Me.lstFilenamesUsed.View = System.Windows.Forms.View.Details
		'
		'colFileName
		'
		resources.ApplyResources(Me.colFileName, "colFileName")
		'
		'colFileSize
		'
		resources.ApplyResources(Me.colFileSize, "colFileSize")
		'
		'lblDatabaseFiles
		'
		resources.ApplyResources(Me.lblDatabaseFiles, "lblDatabaseFiles")
		Me.lblDatabaseFiles.Name = "lblDatabaseFiles"
		'
		'lblNewPath
		'
		resources.ApplyResources(Me.lblNewPath, "lblNewPath")
		Me.lblNewPath.Name = "lblNewPath"
		'
		'cmdBrowse
		'
		resources.ApplyResources(Me.cmdBrowse, "cmdBrowse")
		Me.cmdBrowse.Name = "cmdBrowse"
		Me.cmdBrowse.UseVisualStyleBackColor = True
		'
		'picProgress
		'
		resources.ApplyResources(Me.picProgress, "picProgress")
		Me.picProgress.BackColor = System.Drawing.Color.Transparent
		Me.picProgress.Image = My.Resources.Resources.loading1
		Me.picProgress.Name = "picProgress"
		Me.picProgress.TabStop = False
		'
		'frmMoveDatabase
		'
		Me.AcceptButton = Me.cmdOK
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.Controls.Add(Me.cmdBrowse)
		Me.Controls.Add(Me.cmbDatabaseName)
		Me.Controls.Add(Me.lstFilenamesUsed)
		Me.Controls.Add(Me.lblDatabaseFiles)
		Me.Controls.Add(Me.txtNewPath)
		Me.Controls.Add(Me.pnlStatus)
		Me.Controls.Add(Me.lblDescription)
		Me.Controls.Add(Me.picProgress)
		Me.Controls.Add(Me.pnlProcessControl)
		Me.Controls.Add(Me.lblDatabaseName)
		Me.Controls.Add(Me.lblNewPath)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMoveDatabase"
		Me.pnlProcessControl.ResumeLayout(False)
		Me.mnuListPopup.ResumeLayout(False)
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlStatus.ResumeLayout(False)
		CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents pnlProcessControl As TableLayoutPanel
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents lblProgress As Label
    Friend WithEvents picProgress As PictureBox
    Friend WithEvents lblDatabaseName As Label
    Friend WithEvents pnlStatus As Panel
    Friend WithEvents lblProgress2 As Label
    Friend WithEvents mnuListPopup As ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblDescription As Label
    Friend WithEvents lblDatabaseFiles As Label
    Friend WithEvents lstFilenamesUsed As ListView
    Friend WithEvents colFileName As ColumnHeader
    Friend WithEvents colFileSize As ColumnHeader
    Friend WithEvents cmbDatabaseName As ComboBox
    Friend WithEvents txtNewPath As TextBox
    Friend WithEvents cmdBrowse As Button
    Friend WithEvents lblNewPath As Label
End Class
