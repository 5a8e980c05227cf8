' Implements a modal dialog that gathers a SQL Server connection (server, authentication,
' credentials, database), can list servers and databases, and then opens a SqlClient or OLE DB
' connection. Each slow task runs on its own thread, and the UI is disabled until that thread
' marshals its result back through Invoke. The shared field _workerThread marks the one task whose
' result is still wanted, so clearing it through Cancel or closing makes a running task discard
' its result. ConnectionInfo is the starting point for every connection string built here and
' receives the last one tried.
#Region "using"
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports Microsoft.SqlServer.Management.Smo
Imports QuataRo.Shared

#End Region
Public Class SQLConnectDialog

#Region "Properties & Field"

    ''' <summary>
    ''' Other keywords in this builder, such as a timeout, carry through to every connection string,
    ''' because GetConnectionStringBuilder copies it before overlaying the UI values.
    ''' </summary>
    Public Property ConnectionInfo As New SQLConnectionStringBuilder
    Dim _rememberPasssword As Boolean
    Public Property RememberPassword As Boolean
        Get
            Return _rememberPasssword
        End Get
        Set(value As Boolean)
            _rememberPasssword = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Shown clicks Connect by itself if that button is enabled.
    ''' </summary>
    Public Property TryAutoConnect As Boolean

    ''' <summary>
    ''' Holds the opened SqlClient connection after a successful attempt, and Nothing after a
    ''' failure or when TryConnect is False.
    ''' </summary>
    Public Property ActiveConnection As SqlClient.SqlConnection
    Public Property ActiveConnectionOLEDB As OleDb.OleDbConnection
    Public Property ServerAutoComplete As AutoCompleteSource
    Public Property DatabaseAutoComplete As AutoCompleteSource
    Public Property LocalOnly As Boolean = False
    ''' <summary>
    ''' When False, Connect reports success and closes with OK without opening anything.
    ''' </summary>
    Public Property TryConnect As Boolean = True
    Public Property ConnectAsOLEDB As Boolean = False
    ''' <summary>
    ''' Keeps the database combo disabled even while the rest of the UI is enabled.
    ''' </summary>
    Public Property FixedDatabaseName As Boolean = False
    Public Property NoRememberPassword As Boolean = False
    ''' <summary>
    ''' When True, the connection from each attempt is closed and disposed once the attempt ends.
    ''' </summary>
    Public Property DisposeConnection As Boolean
    ''' <summary>
    ''' The thread is compared with Thread.CurrentThread by each worker and matched by name in
    ''' cmdCancel_Click, so the names set at creation matter.
    ''' </summary>
    Dim _workerThread As Thread

    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf SQLConnectDialog_Load
    End Sub

    ''' <summary>
    ''' The string is parsed at once, so a malformed connection string fails here rather than in the
    ''' dialog.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        ConnectionInfo = New SQLConnectionStringBuilder(ConnectionString)
        AddHandler Load, AddressOf SQLConnectDialog_Load
    End Sub

    Public Function SaveState() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Restore form state
    ''' </summary>
    Public Sub RestoreState(ByVal SavedState As String)

    End Sub
#End Region

#Region "EnableUI"
    ''' <summary>
    ''' Calling the authentication handler re-derives the credentials panel state from the combo's
    ''' new Enabled value, so disabling the UI also disables the credentials panel.
    ''' </summary>
    Private Sub EnableUI(ByVal Flag As Boolean, ByVal LoadingLabel As String)
        LayoutTable.Enabled = Flag
        cmbSQLServer.Enabled = Flag
        cmbDatabaseName.Enabled = If(FixedDatabaseName, False, Flag)
        cmbAuthentication.Enabled = Flag
        cmbAuthentication_SelectedIndexChanged(Nothing, Nothing)
        cmdConnect.Enabled = Flag
        picProgress.Visible = Not Flag
        lblStatus.Visible = Not Flag
        lblStatus.Text = LoadingLabel
    End Sub
    ''' <summary>
    ''' Worker threads call this, so the update is sent to the UI thread. Any exception, for example
    ''' from a form disposed between the check and Invoke, is swallowed.
    ''' </summary>
    Private Sub EnableUISync(ByVal Flag As Boolean, ByVal LoadingLabel As String)
        Try
            If Not Me.IsDisposed Then
                If Me.InvokeRequired Then
                    Me.Invoke(New VoidHandler(Sub() EnableUI(Flag, LoadingLabel)))
                Else
                    EnableUI(Flag, LoadingLabel)
                End If
            End If
        Catch

        End Try
    End Sub
#End Region

#Region "SQL Server"

#Region "Browse Server"
    ''' <summary>
    ''' The UI must be read on the UI thread, so callers build this snapshot before starting a
    ''' worker. Index 0 of the authentication combo means integrated security. Login and password
    ''' are copied either way.
    ''' </summary>
    Private Function GetConnectionStringBuilder(ByVal IncludeDatabase As Boolean) As SQLConnectionStringBuilder
        Dim cnString As New SQLConnectionStringBuilder(ConnectionInfo.ConnectionString)
        With cnString
            .DataSource = cmbSQLServer.Text
            .IntegratedSecurity = (cmbAuthentication.SelectedIndex = 0)
            .UserID = txtLogin.Text
            .Password = txtPassword.Text
            ' Listing databases passes False, so the server's default database is used instead of
            ' the one typed.
            .InitialCatalog = If(IncludeDatabase, cmbDatabaseName.Text, String.Empty)
            .AsynchronousProcessing = True
        End With
        Return cnString
    End Function
    ''' <summary>
    ''' Servers are browsed only while the list is empty. Server text changes clear only the
    ''' database list, so after a successful browse this does not repeat.
    ''' </summary>
    Private Sub cmbSQLServer_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSQLServer.DropDown
        If cmbSQLServer.Items.Count = 0 Then
            ' Posted so it runs after the drop-down opens, closing it while the placeholder item
            ' shows and browsing runs.
            BeginInvoke(New VoidHandler(Sub() cmbSQLServer.DroppedDown = False))

            ' add default instance
            cmbSQLServer.Items.Add(My.Resources.SQLConnect.BROWSE)
            ' disable UI
            EnableUISync(False, My.Resources.SQLConnect.BROWSE)
            ' start working thread
            _workerThread = New Thread(AddressOf GetServerInstances) With {
                .Name = "GetServerInstances"
            }
            _workerThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Any enumeration error becomes Nothing, and the placeholder item then stays in the list.
    ''' </summary>
    Private Sub GetServerInstances()
        Dim servers As Object
        Try
            servers = SQLConnectionHelper.EnumerateServers(True)
        Catch ex As Exception
            servers = Nothing
        End Try
        ' The worker is no longer the current one after Cancel or close, so the result is dropped
        ' without touching the UI.
        If _workerThread Is Thread.CurrentThread Then
            Me.Invoke(New VoidHandler(Sub()
                                          If servers IsNot Nothing Then
                                              cmbSQLServer.Items.Clear()
                                              ' add default SQL instance
                                              ' also do cancel servers list update
                                              cmbSQLServer.Items.Add(String.Empty)
                                              ' Any other return type leaves only the empty entry.
                                              If TypeOf servers Is List(Of String) Then
                                                  cmbSQLServer.Items.AddRange(DirectCast(servers, List(Of String)).ToArray)
                                              End If
                                              cmbSQLServer.DroppedDown = True
                                          End If
                                      End Sub))
            EnableUISync(True, String.Empty)
            _workerThread = Nothing
        End If
    End Sub
#End Region

#Region "Form Event"
    ''' <summary>
    ''' cmdCancel_Click sets the Cancel button's result to None when it stops a running task, which
    ''' blocks this one close. The result is then set back to Cancel so the next Cancel closes the
    ''' form.
    ''' </summary>
    Private Sub SQLConnectDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If cmdCancel.DialogResult = DialogResult.None Then
            e.Cancel = True
            cmdCancel.DialogResult = DialogResult.Cancel
        End If
        ' Any worker still running will now skip its UI updates.
        _workerThread = Nothing
    End Sub
    Private Sub cmbAuthentication_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAuthentication.SelectedIndexChanged
        ' Credentials are editable only for non-integrated authentication while the combo itself
        ' is enabled.
        If cmbAuthentication.SelectedIndex = 0 OrElse Not cmbAuthentication.Enabled Then
            pnlCredentials.Enabled = False
        Else
            pnlCredentials.Enabled = True
        End If
    End Sub
#End Region

#Region "Database info"
    Private Sub cmbDatabaseName_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDatabaseName.DropDown
        If cmbDatabaseName.Items.Count = 0 Then
            ' add default instance
            cmbDatabaseName.Items.Add(My.Resources.SQLConnect.BROWSE)
            ' disable UI
            EnableUISync(False, String.Empty)
            _workerThread = New Thread(AddressOf GetDatabasenames) With {
                .Name = "GetDatabasenames"
            }
            ' The snapshot leaves out the database, so a database that is not valid cannot stop
            ' the listing.
            _workerThread.Start(GetConnectionStringBuilder(False))
        End If
    End Sub
    ''' <summary>
    ''' Any failure in opening or listing leaves the placeholder in the list. The result is also
    ''' dropped when SQLConnectWorker reports a pending cancellation.
    ''' </summary>
    Private Sub GetDatabasenames(ByVal obj As Object)
        Dim cnString As SQLConnectionStringBuilder = DirectCast(obj, SQLConnectionStringBuilder)
        Dim con As SqlConnection = New SqlConnection(cnString.ConnectionString)
        Dim dbs As List(Of String)
        Try
            con.Open()
            dbs = SQLConnectionHelper.EnumerateDatabases(con)
            con.Close()
        Catch ex As Exception
            dbs = Nothing
        End Try
        If _workerThread Is Thread.CurrentThread Then
            Me.Invoke(New VoidHandler(Sub()
                                          If TypeOf dbs Is List(Of String) AndAlso Not SQLConnectWorker.CancellationPending Then
                                              cmbDatabaseName.Items.Clear()
                                              cmbDatabaseName.Items.AddRange(dbs.ToArray)
                                          End If
                                      End Sub))
            EnableUISync(True, String.Empty)
            _workerThread = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Wired to the server combo, so changing the server empties the database list and forces the
    ''' next drop-down to list databases again.
    ''' </summary>
    Private Sub cmbDatabaseName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSQLServer.TextChanged
        cmbDatabaseName.Items.Clear()
    End Sub
#End Region

#Region "Sever Connect"


    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConnect.Click
        ' disable UI
        EnableUISync(False, My.Resources.SQLConnect.ConnectingSQL)
        RememberPassword = Me.chkSavePassword.Checked
        _workerThread = New Thread(AddressOf AsyncConnect) With {
            .Name = "AsyncConnect"
        }
        _workerThread.Start(GetConnectionStringBuilder(True))
    End Sub

    ''' <summary>
    ''' The result is True after a successful open, or the exception message after a failure, and
    ''' the UI thread decides from its type what to do.
    ''' </summary>
    Private Sub AsyncConnect(ByVal obj As Object)
        Dim cnString As SQLConnectionStringBuilder = DirectCast(obj, SQLConnectionStringBuilder)
        Dim result As Object
        If TryConnect Then
            If ConnectAsOLEDB Then
                cnString.AsynchronousProcessing = False
                ' For example, Data Source=srv;Integrated Security=True becomes
                ' Provider=SQLOLEDB.1;Data Source=srv;Integrated Security=True.
                Dim OLEDBConnection As OleDb.OleDbConnection = New OleDb.OleDbConnection("Provider=SQLOLEDB.1;" + cnString.ConnectionString)
                ' try connect, return result
                Try
                    OLEDBConnection.Open()
                    result = True   ' connector successfully
                    ActiveConnectionOLEDB = OLEDBConnection
                Catch ex As Exception
                    result = ex.Message
                    ActiveConnectionOLEDB = Nothing
                End Try
                If DisposeConnection Then
                    OLEDBConnection.Close()
                    OLEDBConnection.Dispose()
                End If
            Else
                Dim SQLConnection As SqlConnection = New SqlConnection(cnString.ConnectionString)
                ' try connect, return result
                Try
                    SQLConnection.Open()
                    result = True   ' connector successfully
                    ActiveConnection = SQLConnection
                Catch ex As Exception
                    result = ex.Message
                    ActiveConnection = Nothing
                End Try
                If DisposeConnection Then
                    SQLConnection.Close()
                    SQLConnection.Dispose()
                    SQLConnection = Nothing
                End If
            End If
        Else
            ActiveConnection = Nothing
            result = True
        End If

        ' This is stored whether or not the attempt succeeded, so the values last typed persist.
        ConnectionInfo = cnString
        If _workerThread Is Thread.CurrentThread Then
            Me.Invoke(New VoidHandler(Sub()
                                          If TypeOf result Is Boolean AndAlso result = True Then
                                              Me.DialogResult = DialogResult.OK
                                              ' On success the dialog is hidden with OK. On
                                              ' failure the UI is re-enabled and the server name
                                              ' and error message are shown.
                                              Me.Hide()
                                          ElseIf TypeOf result Is String Then
                                              EnableUISync(True, String.Empty)
                                              MessageBox.Show(String.Format(My.Resources.SQLConnect.CannotConnectTo, ConnectionInfo.DataSource, result.ToString), My.Resources.SQLConnect.ErrorCaption)
                                          ElseIf TypeOf result Is Exception Then

                                          End If
                                      End Sub))
            EnableUISync(True, String.Empty)
            _workerThread = Nothing
        End If
    End Sub
#End Region

    Private Sub SQLConnectWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles SQLConnectWorker.RunWorkerCompleted

    End Sub
    ''' <summary>
    ''' When a task is running, this cancels it instead of closing. The thread is not stopped, only
    ''' forgotten, and a browse or database list is cleared so the next drop-down starts over.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdCancel.Click
        If _workerThread IsNot Nothing Then
            If _workerThread.Name = "GetServerInstances" Then
                cmbSQLServer.Items.Clear()
            ElseIf _workerThread.Name = "GetDatabasenames" Then
                cmbDatabaseName.Items.Clear()
            End If
            _workerThread = Nothing
            EnableUISync(True, String.Empty)
            ' block close form
            cmdCancel.DialogResult = System.Windows.Forms.DialogResult.None
        Else
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    Private Sub SQLConnectDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If TryAutoConnect And cmdConnect.Enabled Then
            ' Pending messages are processed first so the form can finish showing before the UI is
            ' disabled for connecting.
            Application.DoEvents()
            cmdConnect.PerformClick()
        End If
    End Sub
#End Region
End Class
