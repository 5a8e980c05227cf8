' Collects SQL Server backup files, lets the user order them and restores them one after another
' into a named database. Adding a file runs RESTORE HEADERONLY and stores the item as
' "path:position", using the position of the last header row. OK fills a RestoreStateClass from
' the list, and DoRestore starts an asynchronous RESTORE for the current item. Its completion
' callback advances CurrentIndex and chains the next DoRestore; after the last file it logs the
' operation through a stored procedure and closes the form. Server progress messages feed the
' second label, and SetProcessingMode locks the controls while the chain runs.
Imports Microsoft.Data.SqlClient

Public Class frmChooseBackupFiles

    ''' <summary>
    ''' Holds everything the chain of asynchronous restores shares: the ordered items, the index of
    ''' the item in progress, the target options and one command whose connection is reused for
    ''' every statement until CloseConnection disposes both.
    ''' </summary>
    Public Class RestoreStateClass
        Public Property DataPartitionName As String
        Public Property LogPartitionName As String
        Public BackupItems As New List(Of String)
        ''' <summary>
        ''' Index into BackupItems of the file being restored; it is advanced only after that file's
        ''' restore completes without an exception.
        ''' </summary>
        Public CurrentIndex As Integer = 0
        ''' <summary>
        ''' Empty keeps the file locations recorded in the backup; a folder adds MOVE clauses that
        ''' place DatabaseName.mdf and DatabaseName_log.ldf there.
        ''' </summary>
        Public Property ForcePath As String = ""
        ''' <summary>
        ''' Set after error 3101 once the user agrees; from then on every DoRestore forces
        ''' single-user mode before restoring.
        ''' </summary>
        Public Property KillConnections As Boolean = False
        Public DatabaseName As String = ""
        Private cmd As SqlCommand
        Public frmUI As frmChooseBackupFiles

        Public Sub New(cmd As SqlCommand, frm As frmChooseBackupFiles)
            Me.cmd = cmd
            frmUI = frm
        End Sub

        ''' <summary>
        ''' Called first from the UI thread and later from the completion callback, so the label
        ''' updates go through Invoke when required.
        ''' </summary>
        Public Sub DoRestore()
            Dim fn As String = BackupItems(CurrentIndex)
            If frmUI.InvokeRequired Then
                frmUI.Invoke(Sub()
                                 frmUI.lblProgress.Text = String.Format(My.Resources.SQLRestore.FileProgress, System.IO.Path.GetFileName(fn))
                                 frmUI.lblProgress2.Text = String.Empty
                             End Sub)
            Else
                frmUI.lblProgress.Text = String.Format(My.Resources.SQLRestore.FileProgress, System.IO.Path.GetFileName(fn))
                frmUI.lblProgress2.Text = String.Empty
            End If
            ' A failure of the MULTI_USER step is ignored; a failure of the SINGLE_USER step is
            ' shown, but the restore is still attempted.
            If KillConnections Then
                cmd.CommandText = $"ALTER DATABASE [{Replace(DatabaseName, "]", "]]")}] SET MULTI_USER"
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                cmd.CommandText = $"ALTER DATABASE [{Replace(DatabaseName, "]", "]]")}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
            ' Splits at the last colon so a drive-letter colon stays in the path, e.g.
            ' "C:\bk\db.bak:3" gives backup set 3 and path "C:\bk\db.bak"; the text is converted
            ' implicitly to Integer.
            Dim fileNum As Integer = fn.Substring(fn.LastIndexOf(":") + 1)
            fn = fn.Substring(0, fn.LastIndexOf(":"))
            ' Zero removes the command timeout, so a long restore is not cut off.
            cmd.CommandTimeout = 0
            ' Arguments: {0} path with quotes doubled, {1} bracket-escaped name, {2} NORECOVERY
            ' for all but the last item, {3} optional MOVE clauses, {4} backup set. With three
            ' items, indexes 0 and 1 leave the database restoring for the next file, and index 2
            ' recovers it. STATS = 10 makes the server send the progress messages shown by
            ' OnConnectionInfoMessage.
            cmd.CommandText = String.Format("RESTORE DATABASE [{1}] FROM  DISK = N'{0}' WITH  FILE = {4}, {3}  {2}  STATS = 10", Replace(fn, "'", "''"), Replace(DatabaseName, "]", "]]"), If(CurrentIndex < BackupItems.Count - 1, "NORECOVERY,", ""), If(ForcePath.Length > 0, $" MOVE N'{Replace(DataPartitionName, "'", "''")}' TO N'{Replace(System.IO.Path.Combine(ForcePath, DatabaseName & ".mdf"), "'", "''")}',  MOVE N'{Replace(LogPartitionName, "'", "''")}' TO N'{Replace(System.IO.Path.Combine(ForcePath, DatabaseName & "_log.ldf"), "'", "''")}',", ""), fileNum)
            ' Returns at once; OnExecuteComplete runs when the statement ends, possibly on another
            ' thread, with this object as state.
            cmd.BeginExecuteReader(AddressOf OnExecuteComplete, Me)
        End Sub

        ''' <summary>
        ''' EndExecuteReader rethrows any restore error. Error 3101 (database in use) offers a retry
        ''' of the same item with KillConnections; any other error names the failing item, closes
        ''' the connection and unlocks the form.
        ''' </summary>
        Private Sub OnExecuteComplete(ar As IAsyncResult)
            Try
                Using rr = cmd.EndExecuteReader(ar)
                End Using
            Catch ex As Exception
                frmUI.Invoke(Sub()
                                 If TypeOf ex Is SqlException AndAlso DirectCast(ex, SqlException).Number = 3101 Then
                                     If MessageBox.Show(My.Resources.SQLRestore.CannotLockDatabase, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
                                         KillConnections = True
                                         DoRestore()
                                     Else
                                         CloseConnection()
                                         frmUI.SetProcessingMode(False)
                                     End If
                                 Else
                                     MsgBox(String.Format(My.Resources.SQLRestore.RestoreDatabaseFailedOnFile, BackupItems(CurrentIndex), vbNewLine, ex.Message), MsgBoxStyle.Exclamation)
                                     CloseConnection()
                                     frmUI.SetProcessingMode(False)
                                 End If
                             End Sub)
                Return
            End Try
            ' On success the next item is taken; the chain stops after the last index.
            CurrentIndex += 1
            If CurrentIndex >= BackupItems.Count Then
                Try
                    ' Switches the connection to the restored database so the unqualified
                    ' procedure below resolves there; failures are ignored.
                    Dim changedb As New SqlCommand($"USE [{Replace(DatabaseName, "]", "]]")}]", cmd.Connection)
                    changedb.ExecuteNonQuery()
                Catch
                End Try
                frmUI.Invoke(Sub()
                                 ' Log the operation record
                                 Dim addRecord As New SqlCommand("ab_mc_backupadd", cmd.Connection) With {.CommandType = CommandType.StoredProcedure}
                                 ' Asks the server for the procedure's parameters so they can be
                                 ' set by name below.
                                 SqlCommandBuilder.DeriveParameters(addRecord)
                                 addRecord.Parameters("@recdate").Value = Now.ToString
                                 addRecord.Parameters("@type").Value = 3
                                 addRecord.Parameters("@description").Value = String.Format(My.Resources.SQLRestore.DatabaseRestoredLog, Me.BackupItems.Count)
                                 ' Only the first item of the chain is recorded as the file name.
                                 addRecord.Parameters("@filename").Value = BackupItems(0)
                                 addRecord.Parameters("@result").Value = 0
                                 addRecord.ExecuteScalar()
                                 CloseConnection()
                                 MsgBox(My.Resources.SQLRestore.DatabaseRestoreCompletedSuccessfully, MsgBoxStyle.Information)
                                 frmUI.DialogResult = DialogResult.OK
                                 frmUI.Close()
                             End Sub)
            Else
                DoRestore()
            End If

        End Sub

        ''' <summary>
        ''' Reads the connection before disposing the command, then disposes it too, ending the
        ''' connection opened in OK_Button_Click.
        ''' </summary>
        Private Sub CloseConnection()
            Dim cn As SqlConnection = cmd.Connection
            cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' HEADERONLY returns one row per backup set in the file; the loop keeps the Position of the
    ''' last row, or 1 if none. Errors go to the caller's handler. An identical path:position entry
    ''' is not added twice.
    ''' </summary>
    Private Sub AddBackupItem(cn As SqlConnection, FileName As String)
        Dim fromSql As String = $"RESTORE HEADERONLY FROM  DISK = N'{Replace(FileName, "'", "''")}' WITH  NOUNLOAD"
        Dim cmd As New SqlCommand(fromSql, cn)
        Dim currPosition As Integer = 1

        Using rr = cmd.ExecuteReader
            While rr.Read
                currPosition = rr!Position
            End While
        End Using
        Dim fn As String = $"{FileName}:{currPosition.ToString}"
        If Not lstBackupFiles.Items.Contains(fn) Then
            lstBackupFiles.Items.Add(fn)
        End If
    End Sub

    ''' <summary>
    ''' Unless the custom-folder option (index 2) is selected, it reruns the location logic, so
    ''' option 1 follows the current first list item without reopening the folder dialog.
    ''' </summary>
    Private Sub UpdateButtonsState()
        Dim CanDelete As Boolean = lstBackupFiles.SelectedItems.Count > 0
        cmdRemove.Enabled = CanDelete
        RemoveToolStripMenuItem.Enabled = CanDelete
        cmdMoveUp.Enabled = CanDelete
        cmdMoveDown.Enabled = CanDelete
        cmdOK.Enabled = lstBackupFiles.Items.Count > 0
        If cmbDatabaseLocation.SelectedIndex <> 2 Then cmbDatabaseLocation_SelectedIndexChanged(cmbDatabaseLocation, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' True is set before the restore starts; False after a failure or a declined retry, which also
    ''' refreshes the buttons. The name box stays locked whenever ForceDatabaseName is set.
    ''' </summary>
    Public Sub SetProcessingMode(IsProcessing As Boolean)
        picProgress.Visible = IsProcessing
        pnlStatus.Visible = IsProcessing
        pnlProcessControl.Enabled = Not IsProcessing
        pnlListControl.Enabled = Not IsProcessing
        lstBackupFiles.Enabled = Not IsProcessing
        txtDatabaseName.Enabled = Not ForceDatabaseName AndAlso Not IsProcessing
        If IsProcessing Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
            UpdateButtonsState()
        End If
    End Sub

    ''' <summary>
    ''' A message may hold several lines; only the last is shown. Invoke is used because the event
    ''' can arrive on the callback's thread during the asynchronous restore.
    ''' </summary>
    Private Sub OnConnectionInfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        Dim msgs As String() = Split(e.Message, vbCrLf)
        Me.Invoke(Sub()
                      lblProgress2.Text = msgs(msgs.GetUpperBound(0))
                  End Sub)
    End Sub

    ''' <summary>
    ''' Validates the name, then opens a dedicated connection that stays open across the whole
    ''' chain; if opening fails, the form never enters processing mode.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If txtDatabaseName.TextLength = 0 Then
            ErrorProvider1.SetError(txtDatabaseName, My.Resources.SQLRestore.DatabaseNameMustBeNotEmpty)
            Return
        Else
            ErrorProvider1.Clear()
        End If
        Dim dbConnection As SqlConnection = New SqlConnection(ConnectionSettings.ConnectionString)
        Try
            dbConnection.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try
        AddHandler dbConnection.InfoMessage, AddressOf OnConnectionInfoMessage
        Dim restoreState As New RestoreStateClass(New SqlCommand("", dbConnection), Me) With {.DataPartitionName = Me.DataPartitionName, .LogPartitionName = Me.LogPartitionName}
        ' Items are copied in list order, which is the restore order, so Move Up and Move Down
        ' decide the sequence.
        For Each item In lstBackupFiles.Items
            restoreState.BackupItems.Add(item.ToString())
        Next
        restoreState.DatabaseName = txtDatabaseName.Text
        ' An empty location (option 0) means no MOVE clauses.
        restoreState.ForcePath = txtDbLocation.Text
        SetProcessingMode(True)
        restoreState.DoRestore()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' One connection serves all chosen files; an error on one file stops the remaining files, and
    ''' items already added stay in the list.
    ''' </summary>
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click, AddToolStripMenuItem.Click
        Try
            Using ofd As New OpenFileDialog() With {.Filter = My.Resources.SQLRestore.BackupFilter, .Multiselect = True}
                If ofd.ShowDialog = DialogResult.OK Then
                    Using cn As New SqlConnection(ConnectionSettings.ConnectionString)
                        cn.Open()
                        For Each FileName In ofd.FileNames
                            AddBackupItem(cn, FileName)
                        Next
                    End Using
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        UpdateButtonsState()
    End Sub

    Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click, RemoveToolStripMenuItem.Click
        ' Removes the first selected item repeatedly until nothing is selected, avoiding changes
        ' to a collection while iterating it.
        While lstBackupFiles.SelectedItems.Count > 0
            lstBackupFiles.Items.Remove(lstBackupFiles.SelectedItems(0))
        End While
        UpdateButtonsState()
    End Sub

    Private Sub cmdMoveUp_Click(sender As Object, e As EventArgs) Handles cmdMoveUp.Click
        Dim selPos As Integer = lstBackupFiles.SelectedIndex
        ' Index 0 cannot move up; the reselection keeps the item highlighted for repeated clicks.
        If selPos > 0 Then
            Dim itemToMove As Object = lstBackupFiles.SelectedItem
            lstBackupFiles.Items.RemoveAt(selPos)
            lstBackupFiles.Items.Insert(selPos - 1, itemToMove)
            lstBackupFiles.SelectedIndex = selPos - 1
        End If
        UpdateButtonsState()
    End Sub

    Private Sub cmdMoveDown_Click(sender As Object, e As EventArgs) Handles cmdMoveDown.Click
        Dim selPos As Integer = lstBackupFiles.SelectedIndex
        ' The last item cannot move down; the buttons are disabled when nothing is selected.
        If selPos < lstBackupFiles.Items.Count - 1 Then
            Dim itemToMove As Object = lstBackupFiles.SelectedItem
            lstBackupFiles.Items.RemoveAt(selPos)
            lstBackupFiles.Items.Insert(selPos + 1, itemToMove)
            lstBackupFiles.SelectedIndex = selPos + 1
        End If
        UpdateButtonsState()
    End Sub

    Public Property ConnectionSettings As SqlConnectionStringBuilder

    Public Property DefaultDatabaseName As String

    Public Property DataPartitionName As String
    Public Property LogPartitionName As String
    ''' <summary>
    ''' When True, the user cannot edit the database name.
    ''' </summary>
    Public Property ForceDatabaseName As Boolean = False

    Private Sub frmChooseBackupFiles_Load(sender As Object, e As EventArgs) Handles MyClass.Load
        txtDatabaseName.Text = DefaultDatabaseName
        txtDatabaseName.SelectAll()
        ' Starts with option 0, so the backup's own file locations are used.
        cmbDatabaseLocation.SelectedIndex = 0
        UpdateButtonsState()
    End Sub

    Private Sub lstBackupFiles_DragDrop(sender As Object, e As DragEventArgs) Handles lstBackupFiles.DragDrop
        ' Dropped files go through the same header check as the Add button and share one
        ' connection.
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        Try
            Using cn As New SqlConnection(ConnectionSettings.ConnectionString)
                cn.Open()
                For Each FileName In files
                    AddBackupItem(cn, FileName)
                Next
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        UpdateButtonsState()
    End Sub

    Private Sub lstBackupFiles_DragEnter(sender As Object, e As DragEventArgs) Handles lstBackupFiles.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub lstBackupFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstBackupFiles.SelectedIndexChanged
        UpdateButtonsState()
    End Sub

    Private Sub txtDatabaseName_TextChanged(sender As Object, e As EventArgs) Handles txtDatabaseName.TextChanged
        ErrorProvider1.Clear()
    End Sub

    ''' <summary>
    ''' Option 0 clears the path, option 1 uses the folder of the first list item, and option 2 lets
    ''' the user browse; errors while computing the path are ignored and the text is left as it was.
    ''' </summary>
    Private Sub cmbDatabaseLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDatabaseLocation.SelectedIndexChanged
        Try
            If cmbDatabaseLocation.SelectedIndex = 2 Then
                Using txtFolder As New FolderBrowserDialog With {.SelectedPath = txtDbLocation.Text, .RootFolder = Environment.SpecialFolder.MyComputer, .ShowNewFolderButton = True}
                    If txtFolder.ShowDialog = DialogResult.OK Then
                        txtDbLocation.Text = txtFolder.SelectedPath
                    End If
                End Using
            ElseIf cmbDatabaseLocation.SelectedIndex = 1 Then
                If lstBackupFiles.Items.Count > 0 Then
                    txtDbLocation.Text = System.IO.Path.GetDirectoryName(lstBackupFiles.Items(0).ToString)
                Else
                    txtDbLocation.Text = ""
                End If
            Else
                txtDbLocation.Text = ""
            End If
        Catch
        End Try
    End Sub
End Class
