' Restores a SQL Server database from one or more backup files in sequence while a modal form
' shows progress. StartProcess passes the connection and settings to a RestoreStateClass, starts
' the first asynchronous RESTORE and then blocks in ShowDialog. Each completion callback either
' starts the next file or closes the form with a DialogResult. Progress comes from the server's
' STATS messages, which arrive through the connection's InfoMessage event and are marshalled to
' the UI thread with Invoke.
Imports Microsoft.Data.SqlClient

Public Class frmRestoreStatus

    ''' <summary>
    ''' Backup file paths, restored in list order; every file except the last is applied WITH
    ''' NORECOVERY.
    ''' </summary>
    Public Property BackupItems As List(Of String) = New List(Of String)

    Public Property ConnectionSettings As SqlConnectionStringBuilder

    Public Property ActiveConnection As SqlConnection

    Public Property DataPartitionName As String

    Public Property LogPartitionName As String

    Public Property ForceDatabaseName As Boolean = False

    Public Property DirectoryName As String = ""

    ''' <summary>
    ''' Shows or hides the progress bar and switches the wait cursor. The status label always names
    ''' the target database from ConnectionSettings, so ConnectionSettings must be set before this
    ''' is called.
    ''' </summary>
    Public Sub SetProcessingMode(IsProcessing As Boolean)
        OperationProgress.Visible = IsProcessing
        lblStatus.Text = String.Format(My.Resources.SQLRestore.InstallingDatabase, ConnectionSettings.InitialCatalog)
        If IsProcessing Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub OnConnectionInfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        ' Only the last line of the message is read. Val takes its leading number, so a line such
        ' as "30 percent processed." gives 30 and a continuous bar, while text with no leading
        ' number gives 0 and a marquee.
        Dim Lines As String() = Split(e.Message, vbNewLine)
        ' InfoMessage can be raised while the asynchronous command runs off the UI thread, so the
        ' bar is updated through Invoke.
        Invoke(Sub()
                   Dim value As Integer = CInt(Val(Lines(Lines.GetUpperBound(0))))
                   If value > 0 And value <= 100 Then
                       OperationProgress.Style = ProgressBarStyle.Continuous
                       OperationProgress.Value = value
                   Else
                       OperationProgress.Style = ProgressBarStyle.Marquee
                   End If
               End Sub)
    End Sub

    Public Function StartProcess() As DialogResult
        Dim cn As SqlConnection = ActiveConnection
        Dim cmd As SqlCommand = New SqlCommand(String.Empty, cn)
        ' Subscribed before the restore starts, so the first STATS messages reach the progress
        ' bar.
        AddHandler cn.InfoMessage, AddressOf OnConnectionInfoMessage
        With New RestoreStateClass(cn, cmd, Me)
            .DataPartitionName = DataPartitionName
            .LogPartitionName = LogPartitionName
            .BackupItems = BackupItems
            .DatabaseName = ConnectionSettings.InitialCatalog
            .DirectoryName = DirectoryName
            ' ForcePath is set unconditionally, so the data and log files are always relocated
            ' into DirectoryName.
            .ForcePath = True
            SetProcessingMode(True)
            ' start the process
            .DoRestore()

            ' DoRestore only begins the command, so ShowDialog blocks here until a completion
            ' callback sets DialogResult and closes the form: Retry on a failed file, OK
            ' otherwise.
            Return ShowDialog()
        End With
    End Function
End Class

Friend Class RestoreStateClass

    Private _DataPartitionName As String
    Private _LogPartitionName As String

    Public BackupItems As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Index into BackupItems of the file being restored; only OnExecuteComplete advances it.
    ''' </summary>
    Public CurrentIndex As Integer = 0
    Public DirectoryName As String
    Private _ForcePath As Boolean = False
    Public DatabaseName As String = ""
    Public CollationName As String = ""


    Private cmd As SqlCommand
    Private cn As SqlConnection
    Public frmUI As frmRestoreStatus

    Public Sub New(cn As SqlConnection, cmd As SqlCommand, frm As frmRestoreStatus)
        Me.cmd = cmd
        Me.cn = cn
        Me.frmUI = frm
    End Sub

    Public Property DataPartitionName As String
        Get
            Return _DataPartitionName
        End Get
        Set(value As String)
            _DataPartitionName = value
        End Set
    End Property

    Public Property LogPartitionName As String
        Get
            Return _LogPartitionName
        End Get
        Set(value As String)
            _LogPartitionName = value
        End Set
    End Property

    Public Property ForcePath As Boolean
        Get
            Return _ForcePath
        End Get
        Set(value As Boolean)
            _ForcePath = value
        End Set
    End Property

    Public Sub DoRestore()
        ' Runs once per backup file, first from StartProcess and then from OnExecuteComplete, so
        ' the existing-database check below is repeated on each call.
        Dim sBackupFile As String = BackupItems.Item(CurrentIndex)
        Dim sDatabaseNames As List(Of String) = New List(Of String)
        ' This local cmd shadows the field, so the name lookup leaves the restore command
        ' untouched. Names are lowercased for a case-insensitive match.
        Using cmd As SqlCommand = New SqlCommand("SELECT name FROM master..sysdatabases", cn),
            dr As SqlDataReader = cmd.ExecuteReader
            Do While dr.Read
                sDatabaseNames.Add(dr(0).ToString.ToLower)
            Loop
        End Using
        If sDatabaseNames.Contains(DatabaseName.ToLower) Then
            If MessageBox.Show(String.Format(My.Resources.SQLRestore.DbAlreadyExistMsg, DatabaseName), AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                ' Declining skips the RESTORE. After one second a pool thread calls
                ' OnExecuteComplete with Nothing, which counts as not succeeded and still advances
                ' CurrentIndex.
                Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                           Threading.Thread.Sleep(1000)
                                                           OnExecuteComplete(Nothing)
                                                       End Sub)
                Exit Sub
            End If
        End If
        PrepareRestoreCommand(sBackupFile)
        cmd.BeginExecuteReader(AddressOf OnExecuteComplete, Me)
    End Sub

    ''' <summary>
    ''' Sets the RESTORE statement and its parameters for the file at CurrentIndex on cmd.
    ''' </summary>
    Friend Sub PrepareRestoreCommand(sBackupFile As String)
        ' Zero removes the command timeout, since a restore can run for a long time.
        cmd.CommandTimeout = 0
        ' {0} adds NORECOVERY for every file but the last, so with three files indices 0 and 1
        ' leave the database restoring and index 2 recovers it. {1} adds the MOVE clauses. STATS =
        ' 10 reports every ten percent for the progress bar.
        cmd.CommandText = String.Format("RESTORE DATABASE @DatabaseName FROM  DISK = @BackupFile WITH  FILE = 1, {1}  {0}  STATS = 10",
                                        If(CurrentIndex < BackupItems.Count - 1, "NORECOVERY,", ""), If(ForcePath, " MOVE @DataPartitionName TO @DataFile,  MOVE @LogPartitionName TO @LogFile,", ""))
        ' The same command object is reused for each file, so earlier parameters are cleared
        ' first.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@DatabaseName", If(DatabaseName, ""))
        cmd.Parameters.AddWithValue("@BackupFile", If(sBackupFile, ""))
        If ForcePath Then
            cmd.Parameters.AddWithValue("@DataPartitionName", If(DataPartitionName, ""))
            ' For database Sales and directory Data, the targets become Data\Sales.mdf and
            ' Data\Sales_log.ldf.
            cmd.Parameters.AddWithValue("@DataFile", IO.Path.Combine(DirectoryName, DatabaseName & ".mdf"))
            cmd.Parameters.AddWithValue("@LogPartitionName", If(LogPartitionName, ""))
            cmd.Parameters.AddWithValue("@LogFile", IO.Path.Combine(DirectoryName, DatabaseName & "_log.ldf"))
        End If
    End Sub

    Private Sub OnExecuteComplete(Ar As IAsyncResult)
        ' A Nothing result comes only from the declined-overwrite path in DoRestore.
        Dim Succeeded As Boolean = Ar IsNot Nothing
        If Succeeded Then
            Try
                ' EndExecuteReader rethrows any server error raised by the RESTORE; the returned
                ' reader is disposed at once.
                Using cmd.EndExecuteReader(Ar) : End Using
            Catch [Error] As Exception
                frmUI.Invoke(Sub()
                                 MsgBox(String.Format(My.Resources.SQLRestore.RestoreDatabaseFailedOnFile, BackupItems.Item(CurrentIndex), vbNewLine, [Error].Message), MsgBoxStyle.Exclamation, AppName)
                                 ' On failure CurrentIndex is not advanced, and the message names
                                 ' the file that failed.
                                 frmUI.DialogResult = Windows.Forms.DialogResult.Retry
                                 frmUI.Close()
                             End Sub)
                Return
            End Try
        End If
        CurrentIndex += 1
        ' After the last file the form closes with OK. The success message appears only if that
        ' last step actually ran.
        If CurrentIndex >= BackupItems.Count Then
            frmUI.Invoke(Sub()
                             If Succeeded Then
                                 MsgBox(My.Resources.SQLRestore.DatabaseRestoreCompletedSuccessfully, MsgBoxStyle.Information, AppName)
                             End If
                             frmUI.DialogResult = Windows.Forms.DialogResult.OK
                             frmUI.Close()
                         End Sub)
        Else
            ' More files remain, so the next RESTORE starts from this callback thread.
            DoRestore()
        End If
    End Sub
End Class
