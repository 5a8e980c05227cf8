' Writes parsed call records to SQL Server and reports each stored call back to the parser. Each
' save opens its own connection, either synchronously or on the thread pool. Save and SaveAsync
' pick SaveCall or SaveCallAndReturn by the parser's ReturnCall flag. They then run an optional
' callback on that same connection and raise the parser's OnNewCall when the insert produced an ID
' above zero. SaveAsync tracks its pending work items in _asyncRunnersCount, which throttles
' callers and lets Flush and Dispose wait for completion. SaveExtendedInfo also queues work, but
' it is not counted, so Flush does not wait for it.
Imports Microsoft.Data.SqlClient
Imports System.Threading
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.DatabaseModel

Public Class CallsController
    Implements IDisposable, ICallsController

    Private Property _connectionString As String
    ''' <summary>
    ''' Number of SaveAsync work items queued or running. It is changed only through Interlocked,
    ''' rising before queuing and falling in the work item's Finally.
    ''' </summary>
    Private _asyncRunnersCount As Integer
    Private _cmdUpdateParent As SqlCommand
    Private ReadOnly _parser As ParserBase
    Private Property ExtendedFieldNames As String

    Public Sub New(connectionString As String, parser As ParserBase)
        Me._connectionString = connectionString
        Me._parser = parser
    End Sub

    Public Function CreateCall() As CallItem Implements ICallsController.CreateCall
        ' New calls default to a regular record tagged with the parser's currently active PBX id.
        Return New CallItem With {.RecordType = RecordTypeEnum.Regular, .PBXID = Me._parser.ActivePbxId}
    End Function

    Private Function SaveCall(cn As SqlConnection, NewCall As CallItem) As ReturnCall
        Dim result As New ReturnCall()
        Logger.Debug("Adding call")
        Dim cmdAdd As System.Data.Common.DbCommand = New CallItems(cn).GetAddCallCommand(NewCall)
        cmdAdd.Parameters("@returncall").Value = False
        Try
            cmdAdd.ExecuteNonQuery()
            Dim returncode As String = cmdAdd.Parameters.Item(0).Value.ToString
            result.Fields.Add("returncode", returncode)
        Catch ex As Exception
            Logger.Exception("Cannot add call:", ex)
        End Try
        ' Checked even when execution threw, so a failed insert whose output stayed DBNull leaves
        ' ID 0, which callers treat as failure.
        If cmdAdd.Parameters("@callid").Value IsNot DBNull.Value Then
            NewCall.ID = CLng(cmdAdd.Parameters("@callid").Value)
        Else
            NewCall.ID = 0
        End If
        ' Guarded so the interpolated message is only built at debug level.
        If Logger.Instance.Loglevel = LogLevels.Debug Then
            Logger.Debug($"Adding call complete ID={NewCall.ID}")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Save call and return all field values converted to string and add it to ReturnCall.Fields.
    ''' </summary>
    Private Function SaveCallAndReturn(cn As SqlConnection, newCall As CallItem) As ReturnCall
        ' Reads only the first row the insert returns. Column names are lowercased so GetItem can
        ' look them up case-insensitively, and nulls become empty strings; a column "CallID"
        ' holding 42 becomes key "callid" with value "42".
        Dim result As New ReturnCall()
        Dim cmdAdd As System.Data.Common.DbCommand = New CallItems(cn).GetAddCallCommand(newCall)
        cmdAdd.Parameters("@returncall").Value = True
        Try
            Using rdr As System.Data.Common.DbDataReader = cmdAdd.ExecuteReader
                If rdr.Read Then
                    For i As Integer = 0 To rdr.FieldCount - 1
                        result.Fields.Add(rdr.GetName(i).ToLower, CStr(If(rdr.IsDBNull(i), String.Empty, rdr.GetValue(i))))
                    Next
                End If
            End Using
        Catch ex As Exception
            ' Failures here are logged only at debug level, unlike SaveCall.
            Logger.Debug(ex.ToString)
        End Try
        ' Read after the reader has been disposed, since output parameter values are only
        ' available once the reader is closed.
        If cmdAdd.Parameters("@callid").Value IsNot DBNull.Value Then
            newCall.ID = CLng(cmdAdd.Parameters("@callid").Value)
        Else
            newCall.ID = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Add call to database synchronously.
    '''  After adding call it execute saveExtendedAction callback.
    ''' </summary>
    ''' <param name="newCall"></param>
    ''' <param name="saveExtendedAction">Callback to save extended CDR fields.</param>
    Public Sub Save(ByVal newCall As CallItem, Optional saveExtendedAction As Action(Of SqlConnection) = Nothing) _
        Implements ICallsController.Save
        Logger.Debug("Adding call to database: {0}", newCall)
        Dim returnContent As ReturnCall
        ' One connection serves both the insert and the callback, so the callback runs after
        ' newCall.ID has been set.
        Using cn = MSSQL.GetNewConnection(Me._connectionString)
            If _parser.ReturnCall Then
                returnContent = SaveCallAndReturn(cn, newCall)
            Else
                returnContent = SaveCall(cn, newCall)
            End If
            If saveExtendedAction IsNot Nothing Then
                ' Invoked whether or not the insert produced an ID.
                saveExtendedAction.Invoke(cn)
            End If
        End Using
        ' Listeners are notified only for a stored call, and only after the connection has been
        ' disposed.
        If Me._parser IsNot Nothing AndAlso newCall.ID > 0 Then
            Me._parser.OnNewCall(Me, New NewCallEventArgs() With {.Id = newCall.ID, .content = returnContent})
        End If
        If newCall.ID = 0 Then
            Logger.Error("Failed to add call: {0}", newCall.CallDateTime)
        Else
            Logger.Debug("Call added, id= {0}", newCall.ID)
        End If
    End Sub

    ''' <summary>
    ''' Add call to database asynchronously.
    ''' After adding call it executes saveExtendedAction callback.
    ''' </summary>
    ''' <param name="newCall"></param>
    ''' <param name="saveExtendedAction">Callback to save extended CDR fields.</param>
    ''' <param name="afterAddAction">Array with callbacks to continue after successful add call.</param>
    Public Sub SaveAsync(ByVal newCall As CallItem, Optional saveExtendedAction As Action(Of SqlConnection) = Nothing,
                         Optional afterAddAction As Action() = Nothing) Implements ICallsController.SaveAsync
        ' Counting before the wait makes the current call part of the limit. With 20 pending, a
        ' 21st caller raises the count to 21 and blocks, polling every 10 ms, until another item
        ' finishes.
        Interlocked.Increment(_asyncRunnersCount)

        While _asyncRunnersCount > 20
            Thread.Sleep(10)
        End While

        ThreadPool.QueueUserWorkItem(
            Sub()
                Thread.CurrentThread.Name = $"Async save call {newCall.CallDateTime}"
                Logger.Debug("Adding call to database: {0}", newCall)
                Try
                    Dim returnContent As ReturnCall = Nothing
                    ' Each work item uses its own connection, so concurrent saves never share one.
                    Using cn = MSSQL.GetNewConnection(Me._connectionString)
                        If Me._parser.ReturnCall Then
                            returnContent = SaveCallAndReturn(cn, newCall)
                        Else
                            returnContent = SaveCall(cn, newCall)
                        End If
                        If saveExtendedAction IsNot Nothing Then
                            saveExtendedAction.Invoke(cn)
                        End If
                    End Using
                    If Me._parser IsNot Nothing AndAlso newCall.ID > 0 Then
                        Me._parser.OnNewCall(Me, New NewCallEventArgs() With {.Id = newCall.ID, .content = returnContent})
                    End If

                    If newCall.ID = 0 Then
                        Logger.Error("Failed to add call: {0}", newCall.CallDateTime)
                    Else
                        Logger.Debug("Call added, id= {0}", newCall.ID)
                    End If

                Catch ex As Exception
                    Logger.Exception(ex)
                Finally
                    ' Decrementing in Finally releases the slot even when the save, the callback
                    ' or OnNewCall throws; without it, Flush and the throttle loop would wait
                    ' forever.
                    Interlocked.Decrement(_asyncRunnersCount)
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Save extended CDR into dbo.CallUserData
    ''' </summary>
    ''' <param name="fieldValues">List of extendet field values.</param>
    ''' <param name="callId">ID of call.</param>
    ''' <param name="cmdSaveExtended">SqlCommand to save CDR.</param>
    Public Sub SaveExtendedInfo(ByVal fieldValues() As String, ByVal callId As Long, ByVal cmdSaveExtended As System.Data.Common.DbCommand) _
        Implements ICallsController.SaveExtendedInfo
        ' Not counted in _asyncRunnersCount, and it binds the caller's command object to a fresh
        ' connection inside the work item.
        ThreadPool.QueueUserWorkItem(
            Sub()
                Try
                    Logger.Debug(Function()
                                     Dim am As Integer = 0
                                     Dim aw As Integer = 0
                                     ThreadPool.GetAvailableThreads(am, aw)
                                     Return $"Trying to save extended CDR info. Using threadpool - workers available:{am},{aw}"
                                 End Function)
                    Using cn As SqlConnection = MSSQL.GetNewConnection(Me._connectionString)
                        cmdSaveExtended.Connection = cn
                        ' Fill params of CallUserData INSERT
                        For i = 0 To fieldValues.Length - 1
                            ' Check that we have not out of range parameter value
                            If i < (cmdSaveExtended.Parameters.Count - 1) Then
                                cmdSaveExtended.Parameters(i).Value = fieldValues(i)
                            End If
                        Next

                        cmdSaveExtended.Parameters("@callid").Value = callId
                        cmdSaveExtended.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    Logger.Exception("Cannot write extended CDR info.", ex)
                End Try
            End Sub)
    End Sub

    Public Sub UpdateParent(cn As SqlConnection, ByVal id As Long, ByVal newParentId As Long, Optional ByVal newRecordType As RecordTypeEnum? = Nothing) _
        Implements ICallsController.UpdateParent
        ' Runs on the caller's connection, which the caller keeps ownership of.
        CallItems.Instance(cn).UpdateParent(id, newParentId, newRecordType)
    End Sub

    Public Sub Flush() Implements ICallsController.Flush
        ' Busy-waits in 10 ms steps until every SaveAsync work item has finished.
        Do While _asyncRunnersCount > 0
            Thread.Sleep(10)
        Loop
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first explicit Dispose flushes; the flag is set regardless of disposing.
        If Not Me._disposedValue Then
            If disposing Then
                Me.Flush()
            End If
        End If
        Me._disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
