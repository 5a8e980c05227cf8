Imports Microsoft.Data.SqlClient

''' <summary>
''' Deletes Calls rows and IPv4Traffic rows that match FilterText, reporting progress and the final
''' outcome through events.
''' </summary>
Public Class DataRemove
    Public Event Complete(ByVal IsSuccessfull As Boolean, ByVal Message As String)
    Public Event StatusChange(ByVal Message As String)
    ''' <summary>
    ''' Each raise carries only one figure: the total row count with Complete set to 0, or the
    ''' current batch start with TotalRecords set to 0.
    ''' </summary>
    Public Event Progress(ByVal TotalRecords As Integer, ByVal Complete As Integer)


    Public Property ConnectionString As String

    ''' <summary>
    ''' A SQL WHERE predicate put verbatim in place of {0} in both commands; it must name
    ''' CallDateTime wherever the IPv4Traffic delete should filter on StartDateTime.
    ''' </summary>
    Public Property FilterText As String

    Public Property ErrorMessage As String = "?"

    ''' <summary>
    ''' Returns True when both deletes finish without an exception; Complete is raised in every case
    ''' before returning.
    ''' </summary>
    Public Function Start() As Boolean
        Dim Error_Occured = False
        Dim Records As Long


        ' The XML literal's Value gives the script text, with &lt; read as <. The script copies
        ' matching IDs into a numbered table variable and then deletes Calls in batches of 10000
        ' by that number, stopping after the first batch that deletes nothing.
        Dim CallsSqlCommand As XElement = <a>
                    DECLARE	@intRowCount int,
	                @intRowNo int,
	                @intBatchSize int

                    SELECT	@intBatchSize = 10000	-- Set initial batch size
                    DECLARE	@TempTable TABLE
                    (
	                    MyID INT IDENTITY(1,1) NOT NULL,
	                    MyPK INT NOT NULL,
	                    PRIMARY KEY
	                    (
		                    MyID,
		                    MyPK
	                    )
                    )

                    RAISERROR (N'PREPARE', 10, 1) WITH NOWAIT
                    INSERT INTO @TempTable(MyPK)
                    SELECT	ID
                    FROM	viCalls
                    WHERE	{0}
                    ORDER BY ID
                    SELECT @intRowCount = @@ROWCOUNT
                    RAISERROR (N'TOTAL:%d', 10, 1, @intRowCount) WITH NOWAIT

                    SELECT @intRowNo = 1 -- Set Initial start point
                    WHILE @intRowCount > 0
                    BEGIN
	                    RAISERROR (N'POSITION:%d', 10, 1, @intRowNo) WITH NOWAIT
	                    DELETE D
	                    FROM	Calls AS D
		                    JOIN @TempTable AS T
			                     ON T.MyPK = D.ID
			                    AND T.MyID >= @intRowNo
			                    AND T.MyID &lt;= @intRowNo + @intBatchSize
                    --	WHERE	 -0-	-- Repeat the full set of criteria here IF the data could have changed
	                    SELECT	@intRowCount = @@ROWCOUNT,
													                    -- Optionally adjust @intBatchSize Up/Down if the batch is runner faster/slower than allowed
			                    @intRowNo = @intRowNo + @intBatchSize
	                    --WAITFOR DELAY '000:00:05'	-- Optional loop delay to allow other processes to continue running
	                    -- Backup TLog every N iterations (to prevent it growing exceptionally large)
                                    End
                    RAISERROR (N'COMPLETE', 10, 1) WITH NOWAIT
                </a>

        Dim IpTrafficSqlCommand As XElement = <a>
                        DELETE FROM IPv4Traffic WHERE {0}
                </a>

        Using SqlConnection As New SqlConnection(ConnectionString)
            Try
                SqlConnection.Open()
                ' The script's RAISERROR severity 10 WITH NOWAIT messages arrive through
                ' InfoMessage while the command is still running.
                AddHandler SqlConnection.InfoMessage, AddressOf OnConnectionInfoMessage

                RaiseEvent StatusChange(My.Resources.Info.ArchiveRemovingRecords)
                Dim CommandCalls = New SqlCommand(String.Format(CallsSqlCommand.Value, FilterText), SqlConnection) With {.CommandTimeout = 0}

                ' The loop polls every 100 ms, so this call blocks until the whole batch script
                ' has run.
                Dim result As IAsyncResult = CommandCalls.BeginExecuteReader
                While Not result.IsCompleted
                    System.Threading.Thread.Sleep(100)
                End While
                Using Dr = CommandCalls.EndExecuteReader(result)
                    ' RecordsAffected adds up the INSERT into the table variable and every DELETE,
                    ' so each ID is counted twice; for example, 500 matches give 1000, which
                    ' becomes 500.
                    Records = CLng(Dr.RecordsAffected / 2)
                End Using

                RaiseEvent StatusChange(My.Resources.Info.ArchiveRemovingRecords)
                ' The same filter is reused, with its date column renamed to fit IPv4Traffic.
                Dim CommandIpTraffic = New SqlCommand(String.Format(IpTrafficSqlCommand.Value, FilterText.Replace("CallDateTime", "StartDateTime")), SqlConnection) With {.CommandTimeout = 0}

                result = CommandIpTraffic.BeginExecuteReader
                While Not result.IsCompleted
                    System.Threading.Thread.Sleep(100)
                End While
                Using Dr = CommandIpTraffic.EndExecuteReader(result)
                    Records += Dr.RecordsAffected
                End Using

            Catch ex As Threading.ThreadAbortException
                ' A thread abort is caught separately but handled the same way as any other
                ' exception.
                Error_Occured = True
                ErrorMessage = ex.Message
            Catch ex As Exception
                Error_Occured = True
                ErrorMessage = ex.Message
            Finally
                ' Runs whether or not an exception occurred, so listeners always receive exactly
                ' one Complete.
                If Not Error_Occured Then
                    RaiseEvent Complete(True, String.Format(My.Resources.Info.ArchiveRemovedFromDatabase, Records))
                Else
                    RaiseEvent Complete(False, String.Format(My.Resources.Info.ArchiveOperationCancelled, ErrorMessage))
                End If
            End Try
        End Using

        Return Not Error_Occured
    End Function

    Private Sub OnConnectionInfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        RaiseEvent StatusChange(e.Message)

        ' PREPARE is only forwarded as a status. TOTAL:n and POSITION:n have their numeric part
        ' split off after the colon and converted implicitly to the Integer event arguments.
        Select Case e.Message
            Case "PREPARE"

            Case Else
                If e.Message.Contains("TOTAL:") Then
                    RaiseEvent Progress(e.Message.Split(":")(1), 0)
                ElseIf e.Message.Contains("POSITION:") Then
                    RaiseEvent Progress(0, e.Message.Split(":")(1))
                End If
        End Select
    End Sub
End Class
