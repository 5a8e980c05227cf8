Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common

''' <summary>
''' Keeps the calls a parser saves instead of writing them to the database. Like CallsController
''' it gives each saved call an ID and raises the parser's NewCall for it.
''' </summary>
Friend Class RecordingCallsController
    Implements ICallsController

    Private ReadOnly _parser As ParserBase
    Private ReadOnly _real As CallsController
    Public ReadOnly Saved As New List(Of CallItem)

    Public Sub New(parser As ParserBase)
        _parser = parser
        _real = New CallsController(Nothing, parser)
    End Sub

    Public Function CreateCall() As CallItem Implements ICallsController.CreateCall
        Return _real.CreateCall()
    End Function

    Public Sub Save(newCall As CallItem, Optional saveExtendedAction As Action(Of SqlConnection) = Nothing) Implements ICallsController.Save
        SyncLock Saved
            Saved.Add(newCall)
            newCall.ID = Saved.Count
        End SyncLock
        GetType(ParserBase).GetMethod("OnNewCall", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(_parser, {Me, New NewCallEventArgs With {.Id = newCall.ID}})
    End Sub

    Public Sub SaveAsync(newCall As CallItem, Optional saveExtendedAction As Action(Of SqlConnection) = Nothing, Optional afterAddAction() As Action = Nothing) Implements ICallsController.SaveAsync
        Save(newCall, saveExtendedAction)
    End Sub

    Public Sub SaveExtendedInfo(fieldValues() As String, callId As Long, cmdSaveExtended As System.Data.Common.DbCommand) Implements ICallsController.SaveExtendedInfo
    End Sub

    Public Sub UpdateParent(cn As SqlConnection, id As Long, newParentId As Long, Optional newRecordType As RecordTypeEnum? = Nothing) Implements ICallsController.UpdateParent
    End Sub

    Public Sub Flush() Implements ICallsController.Flush
    End Sub
End Class

Friend Module TestSupport

    Private _standIn As String

    ''' <summary>
    ''' The SQL Server stand-in (stubs/SqlServer) listening in this process; it answers every
    ''' request with an empty result, so stored parser settings fall back to their defaults.
    ''' </summary>
    Public Function StandInConnectionString() As String
        If _standIn Is Nothing Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Dim main = Assembly.Load("SqlServer").GetType("SqlServer.Program").GetMethod("Main", BindingFlags.NonPublic Or BindingFlags.Static)
            main.Invoke(Nothing, {New String() {port.ToString()}})
            _standIn = $"Data Source=127.0.0.1,{port};User ID=sa;Password=x;Encrypt=False;Connect Timeout=10"
        End If
        Return _standIn
    End Function

    ''' <summary>
    ''' Sets the parser up as the observer does (connection, then equipment), with the calls kept
    ''' in memory.
    ''' </summary>
    Public Function Prepare(parser As ParserBase) As RecordingCallsController
        parser.ConnectionString = StandInConnectionString()
        Dim writer As New RecordingCallsController(parser)
        parser.DatabaseWriter = writer
        parser.ActivePbxId = 1
        Return writer
    End Function

    Public Function Errors(parser As ParserBase) As List(Of ParserErrorEventArgs)
        Dim list As New List(Of ParserErrorEventArgs)
        AddHandler parser.ParseError, Sub(s, e) list.Add(e)
        Return list
    End Function

    Public Sub Feed(parser As ParserBase, text As String)
        parser.ParseBlock(Encoding.ASCII.GetBytes(text))
    End Sub

    ''' <summary>
    ''' A fixed-width row: each pair is a 0-based start and the text written there.
    ''' </summary>
    Public Function FixedRow(ParamArray parts() As Object) As String
        Dim row As New StringBuilder(New String(" "c, 120))
        For i = 0 To parts.Length - 1 Step 2
            Dim start = CInt(parts(i))
            Dim text = CStr(parts(i + 1))
            row.Remove(start, text.Length).Insert(start, text)
        Next
        Return row.ToString().TrimEnd()
    End Function

    Public Sub SetField(target As Object, name As String, value As Object)
        Dim t = target.GetType()
        Do
            Dim f = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            If f IsNot Nothing Then
                f.SetValue(target, value)
                Return
            End If
            t = t.BaseType
        Loop
    End Sub
End Module
