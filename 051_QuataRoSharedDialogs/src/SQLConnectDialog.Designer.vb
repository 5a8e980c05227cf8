#Region "using"

#End Region
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLConnectDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If ActiveConnection IsNot Nothing Then
                ActiveConnection.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SQLConnectDialog))
        pnlCredentials = New System.Windows.Forms.Panel()
        txtLogin = New System.Windows.Forms.TextBox()
        chkSavePassword = New System.Windows.Forms.CheckBox()
        txtPassword = New System.Windows.Forms.TextBox()
        label1 = New System.Windows.Forms.Label()
        label2 = New System.Windows.Forms.Label()
        cmbSQLServer = New System.Windows.Forms.ComboBox()
        cmdCancel = New System.Windows.Forms.Button()
        cmdConnect = New System.Windows.Forms.Button()
        label4 = New System.Windows.Forms.Label()
        lblServerName = New System.Windows.Forms.Label()
        lblAuth = New System.Windows.Forms.Label()
        cmbAuthentication = New System.Windows.Forms.ComboBox()
        cmbDatabaseName = New System.Windows.Forms.ComboBox()
        SQLConnectWorker = New System.ComponentModel.BackgroundWorker()
        picProgress = New System.Windows.Forms.PictureBox()
        TooltipProgress = New System.Windows.Forms.ToolTip(components)
        lblStatus = New System.Windows.Forms.Label()
        LayoutTable = New System.Windows.Forms.TableLayoutPanel()
        pnlDatabase = New System.Windows.Forms.Panel()
        pnlMain = New System.Windows.Forms.Panel()
        pnlCredentials.SuspendLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        LayoutTable.SuspendLayout()
        pnlDatabase.SuspendLayout()
        pnlMain.SuspendLayout()
        SuspendLayout()
        '
        'pnlCredentials
        '
        resources.ApplyResources(pnlCredentials, "pnlCredentials")
        pnlCredentials.Controls.Add(txtLogin)
        pnlCredentials.Controls.Add(chkSavePassword)
        pnlCredentials.Controls.Add(txtPassword)
        pnlCredentials.Controls.Add(label1)
        pnlCredentials.Controls.Add(label2)
        pnlCredentials.Name = "pnlCredentials"
        '
        'txtLogin
        '
        resources.ApplyResources(txtLogin, "txtLogin")
        txtLogin.Name = "txtLogin"
        '
        'chkSavePassword
        '
        resources.ApplyResources(chkSavePassword, "chkSavePassword")
        chkSavePassword.Name = "chkSavePassword"
        chkSavePassword.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        resources.ApplyResources(txtPassword, "txtPassword")
        txtPassword.Name = "txtPassword"
        txtPassword.UseSystemPasswordChar = True
        '
        'label1
        '
        resources.ApplyResources(label1, "label1")
        label1.Name = "label1"
        '
        'label2
        '
        resources.ApplyResources(label2, "label2")
        label2.Name = "label2"
        '
        'cmbSQLServer
        '
        resources.ApplyResources(cmbSQLServer, "cmbSQLServer")
        cmbSQLServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        cmbSQLServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        cmbSQLServer.FormattingEnabled = True
        cmbSQLServer.Name = "cmbSQLServer"
        '
        'cmdCancel
        '
        resources.ApplyResources(cmdCancel, "cmdCancel")
        cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        cmdCancel.Name = "cmdCancel"
        cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdConnect
        '
        resources.ApplyResources(cmdConnect, "cmdConnect")
        cmdConnect.Name = "cmdConnect"
        cmdConnect.UseVisualStyleBackColor = True
        '
        'label4
        '
        resources.ApplyResources(label4, "label4")
        label4.Name = "label4"
        '
        'lblServerName
        '
        resources.ApplyResources(lblServerName, "lblServerName")
        lblServerName.Name = "lblServerName"
        '
        'lblAuth
        '
        resources.ApplyResources(lblAuth, "lblAuth")
        lblAuth.Name = "lblAuth"
        '
        'cmbAuthentication
        '
        resources.ApplyResources(cmbAuthentication, "cmbAuthentication")
        cmbAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cmbAuthentication.FormattingEnabled = True
        cmbAuthentication.Items.AddRange(New Object() {resources.GetString("cmbAuthentication.Items"), resources.GetString("cmbAuthentication.Items1")})
        cmbAuthentication.Name = "cmbAuthentication"
        '
        'cmbDatabaseName
        '
        resources.ApplyResources(cmbDatabaseName, "cmbDatabaseName")
        cmbDatabaseName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        cmbDatabaseName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        cmbDatabaseName.FormattingEnabled = True
        cmbDatabaseName.Name = "cmbDatabaseName"
        '
        'SQLConnectWorker
        '
        SQLConnectWorker.WorkerSupportsCancellation = True
        '
        'picProgress
        '
        resources.ApplyResources(picProgress, "picProgress")
        picProgress.BackColor = System.Drawing.Color.Transparent
        picProgress.Image = Global.QuataRo.Shared.Dialogs.My.Resources.Resources.ProgressLoading
        picProgress.Name = "picProgress"
        picProgress.TabStop = False
        TooltipProgress.SetToolTip(picProgress, resources.GetString("picProgress.ToolTip"))
        '
        'lblStatus
        '
        resources.ApplyResources(lblStatus, "lblStatus")
        lblStatus.Name = "lblStatus"
        '
        'LayoutTable
        '
        resources.ApplyResources(LayoutTable, "LayoutTable")
        LayoutTable.Controls.Add(pnlDatabase, 0, 2)
        LayoutTable.Controls.Add(pnlMain, 0, 0)
        LayoutTable.Controls.Add(pnlCredentials, 0, 1)
        LayoutTable.Name = "LayoutTable"
        '
        'pnlDatabase
        '
        resources.ApplyResources(pnlDatabase, "pnlDatabase")
        pnlDatabase.Controls.Add(cmbDatabaseName)
        pnlDatabase.Controls.Add(label4)
        pnlDatabase.Name = "pnlDatabase"
        '
        'pnlMain
        '
        resources.ApplyResources(pnlMain, "pnlMain")
        pnlMain.Controls.Add(cmbSQLServer)
        pnlMain.Controls.Add(lblServerName)
        pnlMain.Controls.Add(lblAuth)
        pnlMain.Controls.Add(cmbAuthentication)
        pnlMain.Name = "pnlMain"
        '
        'SQLConnectDialog
        '
        AcceptButton = cmdConnect
        resources.ApplyResources(Me, "$this")
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        CancelButton = cmdCancel
        Controls.Add(LayoutTable)
        Controls.Add(lblStatus)
        Controls.Add(picProgress)
        Controls.Add(cmdCancel)
        Controls.Add(cmdConnect)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "SQLConnectDialog"
        pnlCredentials.ResumeLayout(False)
        pnlCredentials.PerformLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        LayoutTable.ResumeLayout(False)
        pnlDatabase.ResumeLayout(False)
        pnlDatabase.PerformLayout()
        pnlMain.ResumeLayout(False)
        pnlMain.PerformLayout()
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdConnect As System.Windows.Forms.Button
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents lblServerName As System.Windows.Forms.Label
    Private WithEvents lblAuth As System.Windows.Forms.Label
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents SQLConnectWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TooltipProgress As System.Windows.Forms.ToolTip
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Protected WithEvents pnlMain As System.Windows.Forms.Panel
    Public WithEvents LayoutTable As System.Windows.Forms.TableLayoutPanel
    Public WithEvents pnlDatabase As System.Windows.Forms.Panel
    Public WithEvents pnlCredentials As System.Windows.Forms.Panel
    Public WithEvents txtLogin As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents cmbSQLServer As System.Windows.Forms.ComboBox
    Public WithEvents cmbAuthentication As System.Windows.Forms.ComboBox
    Public WithEvents cmbDatabaseName As System.Windows.Forms.ComboBox
    Public WithEvents chkSavePassword As System.Windows.Forms.CheckBox
End Class
