''' <summary>
''' Gives a modeless find dialog over a RichTextBox, plus a resource-string class and an
''' application-settings class. Show creates the frmFind form when it is missing or disposed and
''' wires its Find and Close buttons to FindClick and CloseClick. FindClick turns the dialog's
''' options into RichTextBoxFinds flags and a start offset, then searches the box. A successful
''' search leaves the match selected, and the next search starts from that selection. SQLConnect
''' loads its strings lazily from one cached ResourceManager. MySettings hands out one synchronized
''' settings instance and, in Windows Forms builds, saves it at shutdown.
''' </summary>
Public Class RichTextBoxFinder

    Implements IDisposable

    ''' <summary>
    ''' Created by Show, and created again after the user closes the form, because closing a
    ''' modeless form disposes it.
    ''' </summary>
    Private dlg As frmFind
    Private rtb As RichTextBox
    ''' <summary>
    ''' Only Show reads this, to preset the Up/Down buttons; FindClick reads the buttons instead.
    ''' </summary>
    Public DefaultDirection As SearchDirectionHint
    ''' <summary>
    ''' Each Show resets this to True; it becomes False after the first hit.
    ''' </summary>
    Public FirstSearch As Boolean

    Public Sub New(ByVal rtfObject As RichTextBox)
        rtb = rtfObject
        DefaultDirection = SearchDirectionHint.Down
        FirstSearch = True
    End Sub


    Public Event FindClosed()

    Public Sub Show(ByVal parentForm As Form)
        ' The handlers are attached only when a new form is built, so calling Show on a live
        ' dialog does not attach them twice.
        If dlg Is Nothing OrElse dlg.IsDisposed Then
            dlg = New frmFind
            AddHandler dlg.cmdFind.Click, AddressOf FindClick
            AddHandler dlg.cmdClose.Click, AddressOf CloseClick
        End If
        With dlg
            .cmdStop.Visible = False
            .optUp.Checked = (DefaultDirection = SearchDirectionHint.Up)
            .optDown.Checked = (DefaultDirection = SearchDirectionHint.Down)
            ' The "last found" start option stays disabled until a search succeeds, because until
            ' then there is no found selection to continue from.
            .optStartLastFound.Enabled = False
            FirstSearch = True
            .optStartCurrent.Checked = True
            .Show(parentForm)
        End With
    End Sub

    ''' <summary>
    ''' Closes and releases the form and clears the reference, so a later Show builds a new one;
    ''' FindClosed is not raised here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If dlg IsNot Nothing Then
            dlg.Close()
            dlg.Dispose()
            dlg = Nothing
        End If
    End Sub

    Private Sub FindClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim findOptions As RichTextBoxFinds = RichTextBoxFinds.None
        Dim startAt As Integer = 0
        With dlg
            If .chkMatchCase.Checked Then findOptions = findOptions Or RichTextBoxFinds.MatchCase
            If .chkWholeWord.Checked Then findOptions = findOptions Or RichTextBoxFinds.WholeWord
            If .optUp.Checked Then findOptions = findOptions Or RichTextBoxFinds.Reverse
            ' The three start options pick the offset; the direction decides which end of the
            ' range it marks.
            If .optStartTop.Checked Then
                If .optDown.Checked Then
                    'start from top looking down - start at 0
                    startAt = 0
                Else
                    'start from bottom looking up - start at length
                    startAt = rtb.TextLength
                End If
            ' Current and last-found give the same offset, because a successful Find selects its
            ' match, so the selection is the last hit.
            ElseIf .optStartCurrent.Checked Then
                If .optDown.Checked Then
                    'start at end of selection looking down
                    startAt = rtb.SelectionStart + rtb.SelectionLength
                Else
                    'start at beginning of selection looking up
                    startAt = rtb.SelectionStart
                End If
            ElseIf .optStartLastFound.Checked Then
                If .optDown.Checked Then
                    'start at end of selection looking down
                    startAt = rtb.SelectionStart + rtb.SelectionLength
                Else
                    'start at beginning of selection looking up
                    startAt = rtb.SelectionStart
                End If
            End If

            Dim iPos As Integer = 0
            ' Reverse searches the range 0 to startAt and returns the last match before it. For
            ' example, an upward search from selection start 40 looks only at characters 0 to 40.
            If (findOptions And RichTextBoxFinds.Reverse) <> 0 Then
                iPos = rtb.Find(.txtFindText.Text, 0, startAt, findOptions)
            Else
                ' Forward searches from startAt to the end of the text.
                iPos = rtb.Find(.txtFindText.Text, startAt, findOptions)
            End If
            ' Find returns -1 when there is no match; otherwise it selects the match and returns
            ' its start.
            If iPos < 0 Then
                MsgBox(myFind.TextNotFound, MsgBoxStyle.Exclamation)
            Else
                ' After the first hit the start option switches to "last found", so repeated
                ' clicks step through the matches.
                If FirstSearch Then
                    FirstSearch = False
                    .optStartLastFound.Enabled = True
                    .optStartLastFound.Checked = True
                End If
            End If
        End With
    End Sub

    Private Sub CloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The form is closed before the event is raised; Show creates a new form after this.
        dlg.Close()
        RaiseEvent FindClosed()
    End Sub

End Class


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Class SQLConnect

        ''' <summary>
        ''' Built on first access to ResourceManager, then reused for every lookup.
        ''' </summary>
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' While this is Nothing, GetString uses the thread's current UI culture.
        ''' </summary>
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name must match the embedded resource name, or every lookup fails.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuataRo.Shared.Dialogs.SQLConnect", GetType(SQLConnect).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Browse....
        '''</summary>
        Public Shared ReadOnly Property BROWSE() As String
            Get
                ' GetString returns Nothing when the key is absent for every culture it falls back
                ' to.
                Return ResourceManager.GetString("BROWSE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Can&apos;t connect to server [{0}]. Error: [{1}].
        '''</summary>
        Public Shared ReadOnly Property CannotConnectTo() As String
            Get
                Return ResourceManager.GetString("CannotConnectTo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please wait while trying connect to SQL Server....
        '''</summary>
        Public Shared ReadOnly Property ConnectingSQL() As String
            Get
                Return ResourceManager.GetString("ConnectingSQL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error.
        '''</summary>
        Public Shared ReadOnly Property ErrorCaption() As String
            Get
                Return ResourceManager.GetString("ErrorCaption", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' The synchronized wrapper lets all threads share this one instance through Default.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Records whether the Shutdown handler is attached, so Default attaches it only once.
    ''' </summary>
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Saves only when the project setting asks for it.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               ' The flag is checked once outside the lock and again inside it, so concurrent
               ' first calls attach the handler only once.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace
