Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Windows.Forms

''' <summary>
''' A caption followed by a thin line that divides a settings page into sections.
''' </summary>
Public Class FrameBar
    Inherits Control

    ''' <summary>
    ''' SupportsTransparentBackColor lets the bar show its parent's background. ResizeRedraw
    ''' repaints the whole control on every resize, so the line always reaches the right edge, and
    ''' OptimizedDoubleBuffer avoids flicker while it does.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        ' The bar is only a caption, so it takes no place in the tab order.
        TabStop = False
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        ' The caption is drawn only in OnPaint, so a new text needs a repaint to appear.
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Measured with the same Graphics and Font used for drawing, so the line starts just after
        ' the drawn caption.
        Dim textSize As Size = TextRenderer.MeasureText(e.Graphics, Text, Font)
        TextRenderer.DrawText(e.Graphics, Text, Font, New Point(0, 0), ForeColor)
        ' The line sits at half the caption height. With a caption 60 pixels wide and 16 high, it
        ' runs at y 8 from x 64 to Width - 1.
        Dim y As Integer = textSize.Height \ 2
        ' Without a caption the line starts at the left edge; otherwise a 4 pixel gap separates it
        ' from the text.
        Dim x As Integer = If(String.IsNullOrEmpty(Text), 0, textSize.Width + 4)
        ' When the caption fills the whole width, no line is drawn, so the line never starts past
        ' its own end.
        If x < Width Then e.Graphics.DrawLine(SystemPens.ControlDark, x, y, Width - 1, y)
    End Sub
End Class

''' <summary>
''' A flat button with an image and a larger text, used as a choice on a page.
''' </summary>
Public Class CommandLink
    Inherits Button

    Public Enum VerticalAlign
        Top
        Middle
        Bottom
    End Enum

    ''' <summary>
    ''' Holds the last value set through ImageVerticalAlign; Middle matches the MiddleLeft that the
    ''' constructor gives ImageAlign.
    ''' </summary>
    Private _imageVerticalAlign As VerticalAlign = VerticalAlign.Middle

    Public Sub New()
        ' Flat style with a zero border leaves only image and text visible. The image sits left of
        ' the text, and the hand cursor marks the button as a link.
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        TextAlign = ContentAlignment.MiddleLeft
        ImageAlign = ContentAlignment.MiddleLeft
        TextImageRelation = TextImageRelation.ImageBeforeText
        Cursor = Cursors.Hand
    End Sub

    Public Property ImageVerticalAlign As VerticalAlign
        Get
            Return _imageVerticalAlign
        End Get
        Set(value As VerticalAlign)
            _imageVerticalAlign = value
            ' The image always stays in the left column and only its vertical place changes; any
            ' value other than Top or Bottom means middle.
            Select Case value
                Case VerticalAlign.Top : ImageAlign = ContentAlignment.TopLeft
                Case VerticalAlign.Bottom : ImageAlign = ContentAlignment.BottomLeft
                Case Else : ImageAlign = ContentAlignment.MiddleLeft
            End Select
        End Set
    End Property
End Class

Namespace UAC

    ''' <summary>
    ''' Elevation of the running process.
    ''' </summary>
    Public Class VistaTools

        ''' <summary>
        ''' True when the process runs with administrator rights (root under Mono).
        ''' </summary>
        Public Shared Function IsElevated() As Boolean
            ' Using disposes the identity's token once the role check is done. IsInRole tests the
            ' current token, so under UAC an administrator whose process is not elevated gets
            ' False.
            Using identity As WindowsIdentity = WindowsIdentity.GetCurrent()
                Return New WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator)
            End Using
        End Function

        ''' <summary>
        ''' The shield shown beside commands that need elevation.
        ''' </summary>
        Public Shared Function GetUacShieldImage() As Image
            ' Builds a new 16 by 16 bitmap from the system shield icon on each call, so every
            ' caller gets its own Image.
            Return New Icon(SystemIcons.Shield, 16, 16).ToBitmap()
        End Function

        ''' <summary>
        ''' Starts this program again with administrator rights and ends this instance; when the
        ''' user declines the elevation this instance keeps running.
        ''' </summary>
        Public Shared Sub RestartElevated()
            ' The "runas" verb works only through the shell, hence UseShellExecute. The working
            ' directory is kept so relative paths resolve as they do in this instance.
            Dim psi As New ProcessStartInfo(Application.ExecutablePath) With {
                .UseShellExecute = True,
                .Verb = "runas",
                .WorkingDirectory = Environment.CurrentDirectory
            }
            Try
                Process.Start(psi)
            Catch ex As Win32Exception
                ' Any Win32Exception from the start, including the one raised when elevation is
                ' declined, returns before Application.Exit.
                Return
            End Try
            ' This instance ends only after the new process has been launched.
            Application.Exit()
        End Sub
    End Class

    ''' <summary>
    ''' Grants rights of the local security policy to a Windows account.
    ''' </summary>
    Public Class WindowsAccountRights

        ''' <summary>
        ''' Sequential layout keeps the fields in the order the native LSA functions expect. Length
        ''' and MaximumLength count bytes, and Buffer points to UTF-16 text.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure LSA_UNICODE_STRING
            Public Length As UShort
            Public MaximumLength As UShort
            Public Buffer As IntPtr
        End Structure

        ''' <summary>
        ''' Passed to LsaOpenPolicy with only Length set; every other field stays zero.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure LSA_OBJECT_ATTRIBUTES
            Public Length As Integer
            Public RootDirectory As IntPtr
            Public ObjectName As IntPtr
            Public Attributes As Integer
            Public SecurityDescriptor As IntPtr
            Public SecurityQualityOfService As IntPtr
        End Structure

        ''' <summary>
        ''' Access rights requested when the policy is opened; SetLogonAsServicePrivelege combines
        ''' both.
        ''' </summary>
        Private Const POLICY_CREATE_ACCOUNT As Integer = &H10
        Private Const POLICY_LOOKUP_NAMES As Integer = &H800

        ''' <summary>
        ''' Returns an NTSTATUS, where 0 means success; a non-zero status goes through
        ''' LsaNtStatusToWinError before it is thrown.
        ''' </summary>
        <DllImport("advapi32.dll", PreserveSig:=True)>
        Private Shared Function LsaOpenPolicy(ByRef SystemName As LSA_UNICODE_STRING, ByRef ObjectAttributes As LSA_OBJECT_ATTRIBUTES, ByVal DesiredAccess As Integer, ByRef PolicyHandle As IntPtr) As UInteger
        End Function

        <DllImport("advapi32.dll", SetLastError:=True, PreserveSig:=True)>
        Private Shared Function LsaAddAccountRights(ByVal PolicyHandle As IntPtr, ByVal AccountSid As Byte(), ByVal UserRights As LSA_UNICODE_STRING(), ByVal CountOfRights As Integer) As UInteger
        End Function

        <DllImport("advapi32.dll")>
        Private Shared Function LsaClose(ByVal ObjectHandle As IntPtr) As UInteger
        End Function

        <DllImport("advapi32.dll")>
        Private Shared Function LsaNtStatusToWinError(ByVal Status As UInteger) As Integer
        End Function

        ''' <summary>
        ''' Gives the account the right to log on as a service (SeServiceLogonRight).
        ''' </summary>
        Public Shared Sub SetLogonAsServicePrivelege(ByVal AccountName As String)
            ' Translating to a SecurityIdentifier throws IdentityNotMappedException when the
            ' account name cannot be resolved, before any policy handle is opened.
            Dim sid As SecurityIdentifier = CType(New NTAccount(AccountName).Translate(GetType(SecurityIdentifier)), SecurityIdentifier)
            ' The LSA call takes the SID in binary form, so the array is sized to exactly
            ' BinaryLength bytes.
            Dim sidBytes(sid.BinaryLength - 1) As Byte
            sid.GetBinaryForm(sidBytes, 0)

            ' An empty LSA_UNICODE_STRING as the system name opens the policy of the local
            ' computer.
            Dim systemName As New LSA_UNICODE_STRING()
            Dim attributes As New LSA_OBJECT_ATTRIBUTES With {.Length = Marshal.SizeOf(GetType(LSA_OBJECT_ATTRIBUTES))}
            Dim policy As IntPtr = IntPtr.Zero
            Dim status As UInteger = LsaOpenPolicy(systemName, attributes, POLICY_CREATE_ACCOUNT Or POLICY_LOOKUP_NAMES, policy)
            ' Nothing has been allocated yet, so throwing here needs no cleanup.
            If status <> 0 Then Throw New Win32Exception(LsaNtStatusToWinError(status))
            Const RightName As String = "SeServiceLogonRight"
            ' Length excludes the terminating null and MaximumLength includes it, so the 19
            ' characters of the right give 38 and 40 bytes.
            Dim right As New LSA_UNICODE_STRING With {
                .Buffer = Marshal.StringToHGlobalUni(RightName),
                .Length = CUShort(RightName.Length * 2),
                .MaximumLength = CUShort((RightName.Length + 1) * 2)
            }
            ' The Finally frees the unmanaged text and closes the policy handle whether or not
            ' adding the right fails.
            Try
                status = LsaAddAccountRights(policy, sidBytes, New LSA_UNICODE_STRING() {right}, 1)
                If status <> 0 Then Throw New Win32Exception(LsaNtStatusToWinError(status))
            Finally
                Marshal.FreeHGlobal(right.Buffer)
                LsaClose(policy)
            End Try
        End Sub
    End Class

End Namespace

Namespace WizardBuilder

    ''' <summary>
    ''' Overrides a wizard button's visibility on one page; Nothing keeps the wizard's default.
    ''' </summary>
    Public Enum enumOverrideBoolean
        ''' <summary>
        ''' The first member, 0, is the type's default, so a page that sets nothing keeps the
        ''' wizard's own choice.
        ''' </summary>
        [Nothing]
        [True]
        [False]
    End Enum

    ''' <summary>
    ''' Welcome shows the left picture. Complete hides Back and Next and turns Cancel into Close, as
    ''' ShowPage sets them.
    ''' </summary>
    Public Enum WizardPageStyle
        Standard
        Welcome
        Complete
    End Enum

    ''' <summary>
    ''' One page of a Wizard. NextPage and PreviousPage, when set, override the page order.
    ''' </summary>
    Public Class WizardPage
        Inherits Panel

        Public Property Title As String
        Public Property Description As String
        Public Property Style As WizardPageStyle = WizardPageStyle.Standard
        Public Property NextPage As WizardPage
        Public Property PreviousPage As WizardPage
        ''' <summary>
        ''' ShowPage reads each of these through Resolve: True or False forces the button, and
        ''' Nothing keeps the computed default.
        ''' </summary>
        Public Property BackVisible As enumOverrideBoolean = enumOverrideBoolean.Nothing
        Public Property NextVisible As enumOverrideBoolean = enumOverrideBoolean.Nothing
        Public Property CancelVisible As enumOverrideBoolean = enumOverrideBoolean.Nothing
    End Class

    ''' <summary>
    ''' Pages shown one at a time under a header, with Back, Next and Cancel buttons. Every change
    ''' of page, by a button or by ActivatePage, raises BeforeSwitchPages (which can cancel it) and
    ''' then AfterSwitchPages.
    ''' </summary>
    Public Class Wizard
        Inherits UserControl

        Public Class BeforeSwitchPagesEventArgs
            Inherits EventArgs
            Public Property OldPage As WizardPage
            Public Property NewPage As WizardPage
            Public Property OldIndex As Integer
            Public Property NewIndex As Integer
            ''' <summary>
            ''' A handler sets this to True to stop the change; ActivatePage reads it after the
            ''' event returns.
            ''' </summary>
            Public Property Cancel As Boolean
        End Class

        Public Class AfterSwitchPagesEventArgs
            Inherits EventArgs
            Public Property OldPage As WizardPage
            Public Property NewPage As WizardPage
            Public Property OldIndex As Integer
            Public Property NewIndex As Integer
        End Class

        Public Event BeforeSwitchPages As EventHandler(Of BeforeSwitchPagesEventArgs)
        Public Event AfterSwitchPages As EventHandler(Of AfterSwitchPagesEventArgs)

        ''' <summary>
        ''' The one list of pages. Pages wraps this same list, so pages added through it are the
        ''' ones the buttons walk.
        ''' </summary>
        Private ReadOnly _pages As New List(Of WizardPage)
        Private ReadOnly pnlHeader As New Panel With {.Dock = DockStyle.Top, .Height = 64, .BackColor = SystemColors.Window}
        Private ReadOnly picHeader As New PictureBox With {.Dock = DockStyle.Right, .Width = 64, .SizeMode = PictureBoxSizeMode.CenterImage}
        Private ReadOnly lblTitle As New Label With {.Location = New Point(12, 8), .AutoSize = True}
        Private ReadOnly lblDescription As New Label With {.Location = New Point(24, 32), .AutoSize = True}
        Private ReadOnly pnlButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 44}
        Private ReadOnly picWelcome As New PictureBox With {.Dock = DockStyle.Left, .Width = 164, .SizeMode = PictureBoxSizeMode.Zoom, .Visible = False}
        Private WithEvents cmdBack As New Button With {.Text = "< Back", .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom, .Size = New Size(80, 26)}
        Private WithEvents cmdNext As New Button With {.Text = "Next >", .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom, .Size = New Size(80, 26)}
        Private WithEvents cmdCancel As New Button With {.Text = "Cancel", .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom, .Size = New Size(80, 26)}
        ''' <summary>
        ''' The page on show. It stays Nothing until the first ActivatePage, and until then Back and
        ''' Next clicks return at once.
        ''' </summary>
        Private _selected As WizardPage

        Public Sub New()
            ' The title uses the control's font made bold, taken at construction.
            lblTitle.Font = New Font(Font, FontStyle.Bold)
            pnlHeader.Controls.AddRange(New Control() {picHeader, lblTitle, lblDescription})
            pnlButtons.Controls.AddRange(New Control() {cmdBack, cmdNext, cmdCancel})
            Controls.Add(picWelcome)
            Controls.Add(pnlHeader)
            Controls.Add(pnlButtons)
            Dock = DockStyle.Fill
        End Sub

        Public ReadOnly Property Pages As WizardPageCollection
            Get
                ' A new wrapper is made on each call, but over the same list, so adding through
                ' any of them changes the wizard's pages.
                Return New WizardPageCollection(_pages)
            End Get
        End Property

        Public Property HeaderImage As Image
            Get
                Return picHeader.Image
            End Get
            Set(value As Image)
                picHeader.Image = value
            End Set
        End Property

        Public Property WelcomeImage As Image
            Get
                Return picWelcome.Image
            End Get
            Set(value As Image)
                picWelcome.Image = value
            End Set
        End Property

        Public ReadOnly Property SelectedPage As WizardPage
            Get
                Return _selected
            End Get
        End Property

        ''' <summary>
        ''' ShowPage enables Next on every page change, so a page that needs Next disabled must set
        ''' this afterwards, for example in AfterSwitchPages.
        ''' </summary>
        Public Property NextEnabled As Boolean
            Get
                Return cmdNext.Enabled
            End Get
            Set(value As Boolean)
                cmdNext.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Moves to the page unless a BeforeSwitchPages handler cancels the move.
        ''' </summary>
        Public Sub ActivatePage(ByVal page As WizardPage)
            ' The indexes come from IndexOf, so they are -1 for Nothing or for a page not in
            ' Pages.
            Dim before As New BeforeSwitchPagesEventArgs With {
                .OldPage = _selected, .NewPage = page,
                .OldIndex = _pages.IndexOf(_selected), .NewIndex = _pages.IndexOf(page)}
            RaiseEvent BeforeSwitchPages(Me, before)
            If before.Cancel Then Return
            ' After a cancel nothing changes: ShowPage and AfterSwitchPages run only for an
            ' accepted move.
            ShowPage(page)
            RaiseEvent AfterSwitchPages(Me, New AfterSwitchPagesEventArgs With {
                .OldPage = before.OldPage, .NewPage = page, .OldIndex = before.OldIndex, .NewIndex = before.NewIndex})
        End Sub

        ''' <summary>
        ''' Shows the page and sets the header, picture and buttons from its properties. Nothing
        ''' hides every page and leaves the header and buttons as they were.
        ''' </summary>
        Private Sub ShowPage(ByVal page As WizardPage)
            _selected = page
            For Each p As WizardPage In _pages
                p.Visible = p Is page
            Next
            If page Is Nothing Then Return
            page.Dock = DockStyle.Fill
            page.BringToFront()
            lblTitle.Text = page.Title
            lblDescription.Text = page.Description
            picWelcome.Visible = page.Style = WizardPageStyle.Welcome
            Dim last As Boolean = page.Style = WizardPageStyle.Complete
            ' By default Back shows on every page except the first and except a Complete page. A
            ' page outside the list has index -1, so it also gets no Back.
            cmdBack.Visible = Resolve(page.BackVisible, Not last AndAlso _pages.IndexOf(page) > 0)
            cmdNext.Visible = Resolve(page.NextVisible, Not last)
            cmdCancel.Visible = Resolve(page.CancelVisible, True)
            cmdCancel.Text = If(last, "Close", "Cancel")
            cmdNext.Enabled = True
            LayoutButtons()
        End Sub

        ''' <summary>
        ''' Maps a page override to a visibility: True and False force it, and Nothing gives
        ''' defaultValue.
        ''' </summary>
        Private Shared Function Resolve(ByVal value As enumOverrideBoolean, ByVal defaultValue As Boolean) As Boolean
            Select Case value
                Case enumOverrideBoolean.True : Return True
                Case enumOverrideBoolean.False : Return False
                Case Else : Return defaultValue
            End Select
        End Function

        ''' <summary>
        ''' Places the visible buttons from the right. With a 400 pixel panel, Cancel goes to x 310,
        ''' Next to 224 and Back to 138; when Next is hidden, Back moves to 224.
        ''' </summary>
        Private Sub LayoutButtons()
            Dim x As Integer = pnlButtons.Width - 10
            For Each b As Button In New Button() {cmdCancel, cmdNext, cmdBack}
                If b.Visible Then
                    x -= b.Width
                    b.Location = New Point(x, 9)
                    x -= 6
                End If
            Next
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            LayoutButtons()
        End Sub

        ''' <summary>
        ''' The page's NextPage wins; otherwise the next page in the list is used. On the last page
        ''' without an override, the click does nothing.
        ''' </summary>
        Private Sub cmdNext_Click(sender As Object, e As EventArgs) Handles cmdNext.Click
            If _selected Is Nothing Then Return
            Dim target As WizardPage = _selected.NextPage
            Dim index As Integer = _pages.IndexOf(_selected)
            If target Is Nothing AndAlso index + 1 < _pages.Count Then target = _pages(index + 1)
            If target IsNot Nothing Then ActivatePage(target)
        End Sub

        Private Sub cmdBack_Click(sender As Object, e As EventArgs) Handles cmdBack.Click
            If _selected Is Nothing Then Return
            ' Mirrors Next: PreviousPage comes first, then the page before it in the list. On the
            ' first page without an override, nothing happens.
            Dim target As WizardPage = _selected.PreviousPage
            Dim index As Integer = _pages.IndexOf(_selected)
            If target Is Nothing AndAlso index > 0 Then target = _pages(index - 1)
            If target IsNot Nothing Then ActivatePage(target)
        End Sub

        Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
            ' The wizard closes its hosting form with a Cancel result; outside a form the click
            ' does nothing.
            Dim frm As Form = FindForm()
            If frm IsNot Nothing Then
                frm.DialogResult = DialogResult.Cancel
                frm.Close()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The ordered pages of a Wizard.
    ''' </summary>
    Public Class WizardPageCollection
        ''' <summary>
        ''' Holds the wizard's own list rather than a copy, so the collection has no state of its
        ''' own.
        ''' </summary>
        Private ReadOnly _list As List(Of WizardPage)

        Friend Sub New(ByVal list As List(Of WizardPage))
            _list = list
        End Sub

        Public Sub Add(ByVal page As WizardPage)
            _list.Add(page)
        End Sub

        Public Sub AddRange(ByVal pages As WizardPage())
            _list.AddRange(pages)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As WizardPage
            Get
                Return _list(index)
            End Get
        End Property
    End Class

End Namespace
