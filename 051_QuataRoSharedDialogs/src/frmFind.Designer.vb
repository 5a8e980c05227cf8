<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFind
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFind))
        Me.lblSearchWhat = New System.Windows.Forms.Label()
        Me.txtFindText = New System.Windows.Forms.TextBox()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.grpStartFrom = New System.Windows.Forms.GroupBox()
        Me.optStartLastFound = New System.Windows.Forms.RadioButton()
        Me.optStartCurrent = New System.Windows.Forms.RadioButton()
        Me.optStartTop = New System.Windows.Forms.RadioButton()
        Me.optUp = New System.Windows.Forms.RadioButton()
        Me.optDown = New System.Windows.Forms.RadioButton()
        Me.grpDirection = New System.Windows.Forms.GroupBox()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.chkMatchCase = New System.Windows.Forms.CheckBox()
        Me.chkWholeWord = New System.Windows.Forms.CheckBox()
        Me.LayoutTable = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSearchOptions2 = New System.Windows.Forms.Panel()
        Me.pnlSearchOptions1 = New System.Windows.Forms.Panel()
        Me.pnlSearch = New System.Windows.Forms.Panel()
        Me.grpStartFrom.SuspendLayout()
        Me.grpDirection.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutTable.SuspendLayout()
        Me.pnlSearchOptions2.SuspendLayout()
        Me.pnlSearchOptions1.SuspendLayout()
        Me.pnlSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSearchWhat
        '
        resources.ApplyResources(Me.lblSearchWhat, "lblSearchWhat")
        Me.lblSearchWhat.Name = "lblSearchWhat"
        '
        'txtFindText
        '
        resources.ApplyResources(Me.txtFindText, "txtFindText")
        Me.txtFindText.Name = "txtFindText"
        '
        'cmdFind
        '
        resources.ApplyResources(Me.cmdFind, "cmdFind")
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.UseVisualStyleBackColor = True
        '
        'cmdStop
        '
        resources.ApplyResources(Me.cmdStop, "cmdStop")
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'grpStartFrom
        '
        resources.ApplyResources(Me.grpStartFrom, "grpStartFrom")
        Me.grpStartFrom.Controls.Add(Me.optStartLastFound)
        Me.grpStartFrom.Controls.Add(Me.optStartCurrent)
        Me.grpStartFrom.Controls.Add(Me.optStartTop)
        Me.grpStartFrom.Name = "grpStartFrom"
        Me.grpStartFrom.TabStop = False
        '
        'optStartLastFound
        '
        resources.ApplyResources(Me.optStartLastFound, "optStartLastFound")
        Me.optStartLastFound.Name = "optStartLastFound"
        Me.optStartLastFound.TabStop = True
        Me.optStartLastFound.UseVisualStyleBackColor = True
        '
        'optStartCurrent
        '
        resources.ApplyResources(Me.optStartCurrent, "optStartCurrent")
        Me.optStartCurrent.Name = "optStartCurrent"
        Me.optStartCurrent.TabStop = True
        Me.optStartCurrent.UseVisualStyleBackColor = True
        '
        'optStartTop
        '
        resources.ApplyResources(Me.optStartTop, "optStartTop")
        Me.optStartTop.Name = "optStartTop"
        Me.optStartTop.TabStop = True
        Me.optStartTop.UseVisualStyleBackColor = True
        '
        'optUp
        '
        resources.ApplyResources(Me.optUp, "optUp")
        Me.optUp.Name = "optUp"
        Me.optUp.TabStop = True
        Me.optUp.UseVisualStyleBackColor = True
        '
        'optDown
        '
        resources.ApplyResources(Me.optDown, "optDown")
        Me.optDown.Name = "optDown"
        Me.optDown.TabStop = True
        Me.optDown.UseVisualStyleBackColor = True
        '
        'grpDirection
        '
        resources.ApplyResources(Me.grpDirection, "grpDirection")
        Me.grpDirection.Controls.Add(Me.optUp)
        Me.grpDirection.Controls.Add(Me.optDown)
        Me.grpDirection.Name = "grpDirection"
        Me.grpDirection.TabStop = False
        '
        'picInfo
        '
        resources.ApplyResources(Me.picInfo, "picInfo")
        Me.picInfo.Image = My.Resources.Resources.InfoIcon
        Me.picInfo.Name = "picInfo"
        Me.picInfo.TabStop = False
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.Name = "lblMessage"
        '
        'chkMatchCase
        '
        resources.ApplyResources(Me.chkMatchCase, "chkMatchCase")
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.UseVisualStyleBackColor = True
        '
        'chkWholeWord
        '
        resources.ApplyResources(Me.chkWholeWord, "chkWholeWord")
        Me.chkWholeWord.Name = "chkWholeWord"
        Me.chkWholeWord.UseVisualStyleBackColor = True
        '
        'LayoutTable
        '
        resources.ApplyResources(Me.LayoutTable, "LayoutTable")
        Me.LayoutTable.Controls.Add(Me.pnlSearchOptions2, 0, 2)
        Me.LayoutTable.Controls.Add(Me.pnlSearchOptions1, 0, 1)
        Me.LayoutTable.Controls.Add(Me.pnlSearch, 0, 0)
        Me.LayoutTable.Name = "LayoutTable"
        '
        'pnlSearchOptions2
        '
        resources.ApplyResources(Me.pnlSearchOptions2, "pnlSearchOptions2")
        Me.pnlSearchOptions2.Controls.Add(Me.chkMatchCase)
        Me.pnlSearchOptions2.Controls.Add(Me.picInfo)
        Me.pnlSearchOptions2.Controls.Add(Me.chkWholeWord)
        Me.pnlSearchOptions2.Controls.Add(Me.lblMessage)
        Me.pnlSearchOptions2.Name = "pnlSearchOptions2"
        '
        'pnlSearchOptions1
        '
        resources.ApplyResources(Me.pnlSearchOptions1, "pnlSearchOptions1")
        Me.pnlSearchOptions1.Controls.Add(Me.grpDirection)
        Me.pnlSearchOptions1.Controls.Add(Me.grpStartFrom)
        Me.pnlSearchOptions1.Name = "pnlSearchOptions1"
        '
        'pnlSearch
        '
        resources.ApplyResources(Me.pnlSearch, "pnlSearch")
        Me.pnlSearch.Controls.Add(Me.lblSearchWhat)
        Me.pnlSearch.Controls.Add(Me.txtFindText)
        Me.pnlSearch.Name = "pnlSearch"
        '
        'frmFind
        '
        Me.AcceptButton = Me.cmdFind
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.LayoutTable)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdFind)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmFind"
        Me.grpStartFrom.ResumeLayout(False)
        Me.grpStartFrom.PerformLayout()
        Me.grpDirection.ResumeLayout(False)
        Me.grpDirection.PerformLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutTable.ResumeLayout(False)
        Me.pnlSearchOptions2.ResumeLayout(False)
        Me.pnlSearchOptions2.PerformLayout()
        Me.pnlSearchOptions1.ResumeLayout(False)
        Me.pnlSearch.ResumeLayout(False)
        Me.pnlSearch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSearchWhat As System.Windows.Forms.Label
    Public WithEvents txtFindText As System.Windows.Forms.TextBox
    Public WithEvents optStartLastFound As System.Windows.Forms.RadioButton
    Public WithEvents optStartCurrent As System.Windows.Forms.RadioButton
    Public WithEvents optStartTop As System.Windows.Forms.RadioButton
    Public WithEvents lblMessage As System.Windows.Forms.Label
    Public WithEvents grpStartFrom As System.Windows.Forms.GroupBox
    Public WithEvents grpDirection As System.Windows.Forms.GroupBox
    Public WithEvents cmdFind As System.Windows.Forms.Button
    Public WithEvents cmdStop As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents LayoutTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlSearchOptions2 As System.Windows.Forms.Panel
    Friend WithEvents pnlSearchOptions1 As System.Windows.Forms.Panel
    Friend WithEvents pnlSearch As System.Windows.Forms.Panel
    Public WithEvents optUp As System.Windows.Forms.RadioButton
    Public WithEvents optDown As System.Windows.Forms.RadioButton
    Public WithEvents picInfo As System.Windows.Forms.PictureBox
    Public WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Public WithEvents chkWholeWord As System.Windows.Forms.CheckBox
End Class
