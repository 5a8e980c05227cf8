' Lets the user pick a database on the open connection and a target folder, then detaches that
' database, moves its files into the folder and attaches them again under the same name. The form
' checks the input, routes the connection's info messages to a second progress label, and hands a
' command on its own connection to MoveDatabaseClass, which runs the work on a separate thread.
' That worker lists the files with sp_helpdb, detaches, moves the files, builds a CREATE DATABASE
' … FOR ATTACH statement and runs it, reporting back through Invoke on the form. SetProcessingMode
' locks the inputs while the worker runs and unlocks them after a failure.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.WebAdministration.ConnectionDialog
Imports System.Threading

Public Class frmMoveDatabase
    Public Class MoveDatabaseClass
        ''' <summary>
        ''' {0} takes the bracket-escaped database name and {1} takes the comma-joined FILENAME
        ''' clauses built by MoveFiles.
        ''' </summary>
        Private Const SQL_CREATEDATABASEONFORATTACH = "CREATE DATABASE [{0}] ON {1} FOR ATTACH"
        Public Property DatabaseName As String
        Public DirectoryName As String
        ''' <summary>
        ''' One command is shared by every step and its CommandText is overwritten before each
        ''' statement, so the steps must run strictly one after another.
        ''' </summary>
        Private cmd As SqlCommand
        Public frmUI As frmMoveDatabase
        Private ProcessThread As Thread
        Public Sub New(ByVal cmd As SqlCommand, ByVal frm As frmMoveDatabase)
            Me.cmd = cmd
            Me.frmUI = frm
        End Sub
        ''' <summary>
        ''' Marshals to the UI thread when called from the worker, and clears the second label so
        ''' info text from an earlier step does not stay next to the new status.
        ''' </summary>
        Private Sub SetStatus(ByVal Message As String)
            If frmUI.InvokeRequired Then
                frmUI.Invoke(Sub()
                                 frmUI.lblProgress.Text = Message
                                 frmUI.lblProgress2.Text = String.Empty
                             End Sub)
            Else
                frmUI.lblProgress.Text = Message
                frmUI.lblProgress2.Text = String.Empty
            End If
        End Sub
        ''' <summary>
        ''' Puts the database back in MULTI_USER first, ignoring any failure, then switches to
        ''' SINGLE_USER WITH ROLLBACK IMMEDIATE, which rolls back and drops the other sessions; a
        ''' failure of that second statement reaches the caller.
        ''' </summary>
        Private Sub KillActiveConnections(ByVal cmd As SqlCommand)
            With cmd
                ' Doubling ] keeps the name valid inside brackets, e.g. a]b becomes [a]]b].
                .CommandText = String.Format("ALTER DATABASE [{0}] SET MULTI_USER", Replace(DatabaseName, "]", "]]"))
                Try
                    .ExecuteNonQuery()
                Catch
                End Try
                .CommandText = String.Format("ALTER DATABASE [{0}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", Replace(DatabaseName, "]", "]]"))
                Try
                    .ExecuteNonQuery()
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Moves each file into DirectoryName and returns the statement that attaches the moved files.
        ''' </summary>
        Friend Function MoveFiles(ByVal files As List(Of String)) As String
            Dim f As String
            'Trasferimento dei files
            Dim DBFNames As New List(Of String)
            ' Example: DirectoryName D:\Data and file C:\Old\db.mdf give D:\Data\db.mdf and the
            ' clause ( FILENAME = N'D:\Data\db.mdf'). Files moved before a failure stay moved, and
            ' the thrown message has the target path appended.
            For Each f In files
                SetStatus(String.Format(My.Resources.SQLRestore.MovingFile, System.IO.Path.GetFileName(f)))
                Dim newFileName As String = System.IO.Path.Combine(DirectoryName, System.IO.Path.GetFileName(f))
                Try
                    System.IO.File.Move(f, newFileName)
                Catch ex As Exception
                    Throw New Exception(ex.Message & ":" & newFileName)
                End Try
                DBFNames.Add(String.Format("( FILENAME = N'{0}')", Replace(newFileName, "'", "''")))
            Next
            SetStatus(String.Format(My.Resources.SQLRestore.AttachingDatabase, DatabaseName))
            ' With two files the result reads CREATE DATABASE [db] ON ( FILENAME = N'…mdf'),(
            ' FILENAME = N'…ldf') FOR ATTACH.
            Return String.Format(SQL_CREATEDATABASEONFORATTACH, Replace(DatabaseName, "]", "]]"), String.Join(",", DBFNames.ToArray))
        End Function

        Public Sub DoRestore()
            ' The work runs off the UI thread so the form keeps painting; every later UI access
            ' goes through Invoke.
            ProcessThread = New Thread(New ThreadStart(AddressOf StartProcess))
            ' Copies the caller's UI culture so the My.Resources strings shown by the worker use
            ' the same language as the form.
            ProcessThread.CurrentUICulture = Thread.CurrentThread.CurrentUICulture
            ProcessThread.Start()
        End Sub
        Private Sub StartProcess()
            Dim f As String
            SetStatus(My.Resources.SQLRestore.EnumeratingDatabaseFiles)
            Try
                'Get the list of files used
                cmd.CommandText = String.Format("EXEC sp_helpdb '{0}'", Replace(DatabaseName, "'", "''"))
                Dim files As New List(Of String)
                Using RS As SqlDataReader = cmd.ExecuteReader
                    ' With a database name, sp_helpdb returns a summary result set first and the
                    ' file list second; NextResult skips to the file list, whose filename column
                    ' holds each physical path.
                    RS.NextResult()
                    While RS.Read
                        files.Add(RS("filename").Trim)
                    End While
                End Using
                ' The detach must come before the move, because SQL Server keeps attached files
                ' open.
                SetStatus(My.Resources.SQLRestore.DetachingDatabase)
                cmd.CommandText = String.Format("EXEC master.dbo.sp_detach_db @dbname = N'{0}'", Replace(DatabaseName, "'", "''"))
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqlException
                    ' On error 3703 the user is asked first. OK runs KillActiveConnections on a
                    ' clone, so the clone's CommandText is overwritten while cmd still holds the
                    ' detach statement for the retry. Cancel throws an empty message, which the
                    ' handler below treats as silent.
                    If ex.Number = 3703 Then 'Database cannot be detached when it is in single-user mode. Use ALTER DATABASE (Transact-SQL) to procedure with caution
                        'Little trick for annoying SQLServer problem: when the backup restore is not completed (for some syste reason) use quickly SQL Server Management Studio
                        '(maybe you also have the Web Administration SW running)
                        'try again executing a query and every thing works again one time
                        Dim VB2005Dirty As DialogResult
                        frmUI.Invoke(Sub()
                                         VB2005Dirty = MessageBox.Show(My.Resources.SQLRestore.CannotLockDatabase, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                                     End Sub)
                        If VB2005Dirty = System.Windows.Forms.DialogResult.OK Then
                            KillActiveConnections(cmd.Clone())
                            Try
                                cmd.ExecuteNonQuery()
                            Catch
                                Throw New Exception(My.Resources.SQLRestore.CannotDetachDatabase)
                            End Try
                        Else
                            Throw New Exception(String.Empty)
                        End If
                    Else
                        Throw
                    End If
                End Try
                cmd.CommandText = MoveFiles(files)
                cmd.ExecuteNonQuery()
                ' InvokeRequired is true on the worker thread, so this is where success is
                ' reported and the dialog closes with OK.
                If frmUI.InvokeRequired Then
                    frmUI.Invoke(Sub()
                                     MessageBox.Show(My.Resources.SQLRestore.DatabaseRestoreCompletedSuccessfully, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                     frmUI.DialogResult = DialogResult.OK
                                     frmUI.Close()
                                 End Sub)
                End If

            Catch ex As Exception
                ' Any failure shows its message unless that message is empty, then re-enables the
                ' inputs; DialogResult is left unset, so the form stays open for another try.
                frmUI.Invoke(Sub()
                                 If ex.Message.Length > 0 Then
                                     MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                 End If
                                 frmUI.SetProcessingMode(False)
                             End Sub)
            End Try
        End Sub

    End Class

    Public Property ConnectionSettings As SqlConnectionStringBuilder
    Public Property DefaultDatabaseName As String
    Public Property DataPartitionName As String
    Public Property LogPartitionName As String
    Public Property ForceDatabaseName As Boolean = False

    Private Sub UpdateButtonsState()
    End Sub
    Public Sub SetProcessingMode(IsProcessing As Boolean)
        lblProgress.Text = String.Empty
        lblProgress2.Text = String.Empty
        picProgress.Visible = IsProcessing
        pnlStatus.Visible = IsProcessing
        pnlProcessControl.Enabled = Not IsProcessing
        txtNewPath.Enabled = Not IsProcessing
        cmdBrowse.Enabled = Not IsProcessing
        ' The database choice stays locked whenever ForceDatabaseName is set, whatever the
        ' processing state.
        cmbDatabaseName.Enabled = Not ForceDatabaseName AndAlso Not IsProcessing
        If IsProcessing Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
            UpdateButtonsState()
        End If
    End Sub


    Public Connection As SqlConnection
    ''' <summary>
    ''' An info message can span several lines and only the last one is shown. Invoke is needed
    ''' because these messages arrive while the worker thread is running commands.
    ''' </summary>
    Private Sub OnConnectionInfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        Dim t = Split(e.Message, vbCrLf)
        Invoke(Sub()
                   lblProgress2.Text = t(t.GetUpperBound(0))
               End Sub)
    End Sub
    ''' <summary>
    ''' The checks run in order and each successful check clears the provider, so at most one error
    ''' icon is shown at a time.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        If cmbDatabaseName.Text.Length = 0 Then
            ErrorProvider1.SetIconPadding(cmbDatabaseName, -20)
            ErrorProvider1.SetError(cmbDatabaseName, My.Resources.SQLRestore.DatabaseNameMustBeNotEmpty)
            Exit Sub
        Else
            ErrorProvider1.Clear()
        End If
        If txtNewPath.Text.Length = 0 OrElse Not System.IO.Directory.Exists(txtNewPath.Text) Then
            ErrorProvider1.SetIconPadding(txtNewPath, -20)
            ErrorProvider1.SetError(txtNewPath, My.Resources.SQLRestore.DatabasePathMustExist)
            Exit Sub
        Else
            ErrorProvider1.Clear()
        End If
        AddHandler Connection.InfoMessage, AddressOf OnConnectionInfoMessage
        ' The worker gets a fresh command on the shared connection, with the name and folder as
        ' they were when OK was clicked.
        Dim procClass As New MoveDatabaseClass(New SqlCommand(String.Empty, Connection), Me) With
            {
                .DatabaseName = cmbDatabaseName.Text,
                .DirectoryName = txtNewPath.Text
            }
        SetProcessingMode(True)
        procClass.DoRestore()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub frmChooseBackupFiles_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Builds the choice list from the database_name column of each row. Any failure,
            ' including SelectedIndex = 0 on an empty list, is swallowed and leaves the list as it
            ' is.
            Dim dt = Connection.GetSchema("Databases")
            Dim dbnames As New List(Of String)
            For Each row As DataRow In dt.Rows
                dbnames.Add(row("database_name"))
            Next
            cmbDatabaseName.DataSource = dbnames
            If cmbDatabaseName.Items.Contains(DefaultDatabaseName) Then
                cmbDatabaseName.Text = DefaultDatabaseName
            Else
                cmbDatabaseName.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
        UpdateButtonsState()
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim dlg As New FolderBrowserDialog With
                {
                    .RootFolder = Environment.SpecialFolder.MyComputer,
                    .SelectedPath = txtNewPath.Text
                }
        If dlg.ShowDialog = DialogResult.OK Then
            txtNewPath.Text = dlg.SelectedPath
        End If
    End Sub

    Private Sub cmbDatabaseName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDatabaseName.SelectedIndexChanged
        lstFilenamesUsed.Items.Clear()
        ' Runs the same two-result-set sp_helpdb call on the UI thread to list each file's path
        ' and size for the selected database.
        With New SqlCommand(String.Format("EXEC sp_helpdb '{0}'", Replace(cmbDatabaseName.Text, "'", "''")), Connection)
            Using RS As SqlDataReader = .ExecuteReader
                RS.NextResult()
                While RS.Read
                    lstFilenamesUsed.Items.Add(RS("filename").Trim).SubItems.Add(RS("size").Trim)
                End While
            End Using
        End With
    End Sub

    Private Sub txtNewPath_TextChanged(sender As Object, e As EventArgs) Handles txtNewPath.TextChanged
        ' OK is enabled only for a non-empty path; whether the folder exists is checked only when
        ' OK is clicked.
        cmdOK.Enabled = CType(sender, TextBox).Text.Length > 0
    End Sub

End Class
