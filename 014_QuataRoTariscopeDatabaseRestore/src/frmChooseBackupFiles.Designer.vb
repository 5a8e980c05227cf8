<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChooseBackupFiles
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChooseBackupFiles))
        Me.pnlProcessControl = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lstBackupFiles = New System.Windows.Forms.ListBox()
        Me.mnuListPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdMoveUp = New System.Windows.Forms.Button()
        Me.cmdMoveDown = New System.Windows.Forms.Button()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.pnlStatus = New System.Windows.Forms.Panel()
        Me.lblProgress2 = New System.Windows.Forms.Label()
        Me.picProgress = New System.Windows.Forms.PictureBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.pnlListControl = New System.Windows.Forms.Panel()
        Me.lblDatabaseLocation = New System.Windows.Forms.Label()
        Me.cmbDatabaseLocation = New System.Windows.Forms.ComboBox()
        Me.txtDbLocation = New System.Windows.Forms.TextBox()
        Me.pnlProcessControl.SuspendLayout()
        Me.mnuListPopup.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStatus.SuspendLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlListControl.SuspendLayout()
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
        'lstBackupFiles
        '
        Me.lstBackupFiles.AllowDrop = True
        Me.lstBackupFiles.ContextMenuStrip = Me.mnuListPopup
        resources.ApplyResources(Me.lstBackupFiles, "lstBackupFiles")
        Me.lstBackupFiles.FormattingEnabled = True
        Me.lstBackupFiles.Name = "lstBackupFiles"
        Me.lstBackupFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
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
        'cmdAdd
        '
        resources.ApplyResources(Me.cmdAdd, "cmdAdd")
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        resources.ApplyResources(Me.cmdRemove, "cmdRemove")
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'cmdMoveUp
        '
        resources.ApplyResources(Me.cmdMoveUp, "cmdMoveUp")
        Me.cmdMoveUp.Name = "cmdMoveUp"
        Me.cmdMoveUp.UseVisualStyleBackColor = True
        '
        'cmdMoveDown
        '
        resources.ApplyResources(Me.cmdMoveDown, "cmdMoveDown")
        Me.cmdMoveDown.Name = "cmdMoveDown"
        Me.cmdMoveDown.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.AutoEllipsis = True
        resources.ApplyResources(Me.lblProgress, "lblProgress")
        Me.lblProgress.Name = "lblProgress"
        '
        'lblDatabaseName
        '
        resources.ApplyResources(Me.lblDatabaseName, "lblDatabaseName")
        Me.lblDatabaseName.Name = "lblDatabaseName"
        '
        'txtDatabaseName
        '
        resources.ApplyResources(Me.txtDatabaseName, "txtDatabaseName")
        Me.txtDatabaseName.Name = "txtDatabaseName"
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
        'picProgress
        '
        resources.ApplyResources(Me.picProgress, "picProgress")
        Me.picProgress.BackColor = System.Drawing.Color.Transparent
        Me.picProgress.Image = My.Resources.Resources.loading1
        Me.picProgress.Name = "picProgress"
        Me.picProgress.TabStop = False
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'pnlListControl
        '
        Me.pnlListControl.Controls.Add(Me.cmdMoveDown)
        Me.pnlListControl.Controls.Add(Me.cmdRemove)
        Me.pnlListControl.Controls.Add(Me.cmdMoveUp)
        Me.pnlListControl.Controls.Add(Me.cmdAdd)
        resources.ApplyResources(Me.pnlListControl, "pnlListControl")
        Me.pnlListControl.Name = "pnlListControl"
        '
        'lblDatabaseLocation
        '
        resources.ApplyResources(Me.lblDatabaseLocation, "lblDatabaseLocation")
        Me.lblDatabaseLocation.Name = "lblDatabaseLocation"
        '
        'cmbDatabaseLocation
        '
        Me.cmbDatabaseLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDatabaseLocation.FormattingEnabled = True
        Me.cmbDatabaseLocation.Items.AddRange(New Object() {resources.GetString("cmbDatabaseLocation.Items"), resources.GetString("cmbDatabaseLocation.Items1"), resources.GetString("cmbDatabaseLocation.Items2")})
        resources.ApplyResources(Me.cmbDatabaseLocation, "cmbDatabaseLocation")
        Me.cmbDatabaseLocation.Name = "cmbDatabaseLocation"
        '
        'txtDbLocation
        '
        resources.ApplyResources(Me.txtDbLocation, "txtDbLocation")
        Me.txtDbLocation.Name = "txtDbLocation"
        Me.txtDbLocation.ReadOnly = True
        '
        'frmChooseBackupFiles
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.txtDbLocation)
        Me.Controls.Add(Me.cmbDatabaseLocation)
        Me.Controls.Add(Me.lblDatabaseLocation)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.pnlProcessControl)
        Me.Controls.Add(Me.lblDatabaseName)
        Me.Controls.Add(Me.lstBackupFiles)
        Me.Controls.Add(Me.pnlListControl)
        Me.Controls.Add(Me.txtDatabaseName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChooseBackupFiles"
        Me.pnlProcessControl.ResumeLayout(False)
        Me.mnuListPopup.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlListControl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlProcessControl As TableLayoutPanel
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents lstBackupFiles As ListBox
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents cmdAdd As Button
    Friend WithEvents cmdMoveDown As Button
    Friend WithEvents cmdMoveUp As Button
    Friend WithEvents cmdRemove As Button
    Friend WithEvents lblProgress As Label
    Friend WithEvents picProgress As PictureBox
    Friend WithEvents txtDatabaseName As TextBox
    Friend WithEvents lblDatabaseName As Label
    Friend WithEvents pnlStatus As Panel
    Friend WithEvents lblProgress2 As Label
    Friend WithEvents mnuListPopup As ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblDescription As Label
    Friend WithEvents pnlListControl As Panel
    Friend WithEvents cmbDatabaseLocation As ComboBox
    Friend WithEvents lblDatabaseLocation As Label
    Friend WithEvents txtDbLocation As TextBox
End Class
