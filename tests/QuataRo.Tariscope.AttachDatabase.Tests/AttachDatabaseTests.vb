Imports System.Reflection
Imports QuataRo.Tariscope.AttachDatabase

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AttachDatabaseTests

    <Fact>
    Public Sub RestoreCommand_MovesFilesAndRecoversOnlyOnTheLastFile()
        ' PrepareRestoreCommand writes its text and parameters into this command, which the test
        ' then reads back.
        Dim cmd As New SqlCommand()
        ' ForcePath with DirectoryName makes the command MOVE the data and log partitions into
        ' /opt/ts.
        Dim state As New RestoreStateClass(Nothing, cmd, Nothing) With {
            .DataPartitionName = "Tariscope", .LogPartitionName = "Tariscope_log", .DatabaseName = "Tariscope",
            .DirectoryName = "/opt/ts", .ForcePath = True}
        state.BackupItems.AddRange({"first.bak", "last.bak"})

        ' first.bak is not the last backup item, so NORECOVERY leaves the database restoring so
        ' that later files can be applied.
        state.PrepareRestoreCommand("first.bak")
        Assert.StartsWith("RESTORE DATABASE @DatabaseName FROM  DISK = @BackupFile WITH  FILE = 1,  MOVE @DataPartitionName TO @DataFile,  MOVE @LogPartitionName TO @LogFile,  NORECOVERY,", cmd.CommandText)
        Assert.Equal("first.bak", cmd.Parameters("@BackupFile").Value)
        ' The data and log files are placed in DirectoryName with the extensions .mdf and .ldf.
        Assert.Equal(IO.Path.Combine("/opt/ts", "Tariscope.mdf"), cmd.Parameters("@DataFile").Value)
        Assert.Equal(IO.Path.Combine("/opt/ts", "Tariscope_log.ldf"), cmd.Parameters("@LogFile").Value)

        ' CurrentIndex 1 points at the last of the two items, so this restore recovers the
        ' database.
        state.CurrentIndex = 1
        state.PrepareRestoreCommand("last.bak")
        Assert.DoesNotContain("NORECOVERY", cmd.CommandText)
        ' There are still six parameters, one for each name in the command text, after a second
        ' preparation, so the parameters are not added twice.
        Assert.Equal(6, cmd.Parameters.Count)
        Assert.Equal("last.bak", cmd.Parameters("@BackupFile").Value)
    End Sub

    ''' <summary>
    ''' A percent message sets a continuous bar to the last percent it contains: two lines giving 10
    ''' and then 20 end at 20. Any other server message switches the bar to marquee.
    ''' </summary>
    <Theory>
    <InlineData("30 percent processed.", 30, ProgressBarStyle.Continuous)>
    <InlineData("10 percent processed." & vbCrLf & "20 percent processed.", 20, ProgressBarStyle.Continuous)>
    <InlineData("Processed 368 pages for database 'Tariscope', file 'Tariscope' on file 1.", 0, ProgressBarStyle.Marquee)>
    Public Sub ProgressMessages_DriveTheProgressBar(message As String, value As Integer, style As ProgressBarStyle)
        Using frm As New frmRestoreStatus()
            ' Reading Handle creates the window handle before the handler updates the form's
            ' controls.
            Dim handle = frm.Handle
            ' The handler is private, so it is called through reflection with a null sender.
            Dim onMessage = GetType(frmRestoreStatus).GetMethod("OnConnectionInfoMessage", BindingFlags.NonPublic Or BindingFlags.Instance)
            onMessage.Invoke(frm, {Nothing, InfoMessage(message)})
            Assert.Equal(style, frm.OperationProgress.Style)
            ' In the marquee case the value is not checked.
            If value > 0 Then Assert.Equal(value, frm.OperationProgress.Value)
        End Using
    End Sub

    ''' <summary>
    ''' The server's info message as SqlClient hands it on; SqlClient builds these only internally.
    ''' </summary>
    Private Shared Function InfoMessage(text As String) As SqlInfoMessageEventArgs
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' The SqlError constructor with the most parameters is chosen, and every argument is
        ' filled by its name and type.
        Dim errorCtor = GetType(SqlError).GetConstructors(flags).OrderByDescending(Function(c) c.GetParameters().Length).First()
        Dim args = errorCtor.GetParameters().Select(Function(p) As Object
                                                        ' errorMessage gets the text, other strings get "",
                                                        ' value types get their defaults, and any other
                                                        ' parameter gets Nothing.
                                                        If p.Name = "errorMessage" Then Return text
                                                        If p.ParameterType Is GetType(String) Then Return ""
                                                        If p.ParameterType.IsValueType Then Return Activator.CreateInstance(p.ParameterType)
                                                        Return Nothing
                                                    End Function).ToArray()
        ' SqlErrorCollection is created through its non-public constructor, and the error is added
        ' through its internal Add method.
        Dim errors = CType(Activator.CreateInstance(GetType(SqlErrorCollection), True), SqlErrorCollection)
        GetType(SqlErrorCollection).GetMethod("Add", flags).Invoke(errors, {errorCtor.Invoke(args)})
        ' The non-public static CreateException(SqlErrorCollection, String) wraps the errors in a
        ' SqlException, and the String parameter is passed a server version string.
        Dim create = GetType(SqlException).GetMethod("CreateException", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(SqlErrorCollection), GetType(String)}, Nothing)
        ' The non-public constructor of the event args takes that exception, as SqlClient does
        ' when it raises InfoMessage.
        Return CType(GetType(SqlInfoMessageEventArgs).GetConstructors(flags).First().Invoke({create.Invoke(Nothing, {errors, "16.00.1000"})}), SqlInfoMessageEventArgs)
    End Function
End Class
