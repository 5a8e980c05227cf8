' Runs stored procedures and ad hoc SQL for call records over the SqlConnection passed to the
' constructor. Commands for adding a call and for changing a call's parent are built once into
' Shared templates. Each use clones the template and points the clone at this instance's
' connection, so the template's parameters are never filled in place. GetAddCallCommand only
' prepares a command, and the caller must execute it. TariffByID instead keeps its own
' per-instance command, and DeleteCalls builds fresh SQL text on every call.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Tariscope.Common
Imports QuataRo.Shared.Extensions

Public Class CallItems
    Private ReadOnly cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Const CallsSource As String = "viCalls"

    Public Const IPv4Source As String = "viIPTraffic"
    Public Const ReturnCodeFieldName As String = "returncode"
    Private cmdTariffByID As SqlCommand

    Public Sub TariffByID(ByVal id As Long)
        ' Created on first use and then reused by this instance, with only the @id value
        ' overwritten on later calls.
        If cmdTariffByID Is Nothing Then cmdTariffByID = MSSQL.NewCommand(cn, "ab_tariffbyid", True)
        cmdTariffByID.Parameters("@id").Value = id
        cmdTariffByID.ExecuteNonQuery()
    End Sub

    Private cmdCallsRemoveByID As SqlCommand

    Public Sub DeleteCalls(ByVal callIdentifiers As IEnumerable(Of Long))
        ' An empty sequence sends no query at all. A non-empty one is enumerated twice, once by
        ' Any and once by the loop.
        If callIdentifiers.Any() Then
            Dim sb As New System.Text.StringBuilder

            For Each c In callIdentifiers
                sb.Append(String.Format("{0},", c))
            Next
            ' Drops the trailing comma: IDs 5 and 7 give "5,7," and then "5,7". This runs only
            ' after at least one ID has been appended, so the length never goes below zero.
            sb.Length -= 1

            cmdCallsRemoveByID = MSSQL.NewQuery(cn, String.Format("DELETE FROM Calls WHERE ID IN ( {0} )", sb.ToString), 30)
            cmdCallsRemoveByID.ExecuteNonQuery()
        End If
    End Sub
    Private Shared _cmdUpdateParent As SqlCommand
    Public Sub UpdateParent(ByVal ID As Long, ByVal NewParentID As Long, Optional ByVal NewRecordType As RecordTypeEnum? = Nothing)
        ' The template is shared by all instances and is built with the connection of whichever
        ' instance gets here first.
        If _cmdUpdateParent Is Nothing Then _cmdUpdateParent = MSSQL.NewCommand(cn, "[ab_modifycallparent]", True)
        ' Working on a clone keeps these parameter values off the shared template. Resetting
        ' Connection makes the clone run on this instance's connection rather than the template's.
        With _cmdUpdateParent.Clone()
            .Connection = cn
            .Parameters("@id").Value = ID
            .Parameters("@parentid").Value = NewParentID
            .Parameters("@rectype").Value = NewRecordType
            .ExecuteNonQuery()
        End With
    End Sub


    Private Shared _saveCallCommand As SqlCommand
    Private Shared _lockSaveCall As New Object

    Public Function GetAddCallCommand(ByVal NewCall As CallItem) As System.Data.Common.DbCommand
        ' The lock makes sure only one template is built when several threads reach this point
        ' while it is still Nothing.
        SyncLock _lockSaveCall
            If _saveCallCommand Is Nothing Then
                _saveCallCommand = MSSQL.NewCommand(cn, "ab_addcall", True)
            End If
        End SyncLock
        ' Each caller gets its own clone, so commands handed out earlier keep their parameter
        ' values.
        Dim cmd As SqlCommand = _saveCallCommand.Clone
        With cmd
            .Connection = cn
            .Parameters("@pbxid").Value = NewCall.PBXID

            .Parameters("@rectype").Value = NewCall.RecordType

            ' String values pass through Truncate with limits of 200, 100 or 50, depending on the
            ' field.
            .Parameters("@originator").Value = NewCall.Originator.Truncate(200)
            .Parameters("@originatorauxid").Value = NewCall.OriginatorAux.Truncate(200)

            .Parameters("@terminator").Value = NewCall.Terminator.Truncate(200)
            .Parameters("@terminatorauxid").Value = NewCall.TerminatorAux.Truncate(200)

            .Parameters("@calldatetime").Value = NewCall.CallDateTime
            .Parameters("@callseconds").Value = NewCall.CallDurationSeconds
            .Parameters("@dialnumber").Value = NewCall.Dialnumber.Truncate(200)

            .Parameters("@clid").Value = NewCall.CLID.Truncate(200)
            .Parameters("@dnis").Value = NewCall.DNIS.Truncate(100)

            .Parameters("@ringtimeseconds").Value = NewCall.RingTimeSeconds
            .Parameters("@holdtimeseconds").Value = NewCall.HoldTimeSeconds

            .Parameters("@terminatereason").Value = NewCall.TerminateReason

            .Parameters("@authcode").Value = NewCall.AuthCode.Truncate(50)
            .Parameters("@projectcode").Value = NewCall.ProjectCode.Truncate(50)
            .Parameters("@parentcallid").Value = NewCall.ParentCallID
            .Parameters("@cost").Value = DALHelper.ValidateParameter(NewCall.Cost)
            .Parameters("@calltype").Value = DALHelper.ValidateParameter(NewCall.CallType)
        End With
        ' Returned unexecuted, so the caller decides when and how to run it.
        Return cmd
    End Function
    Public Function GetCommand(ByVal QueryText As String) As SqlCommand
        Return New SqlCommand(QueryText, cn)
    End Function
    Public Shared Function CallTypeToString(ByVal ct As EnumCallType) As String
        ' A new converter is built on every call.
        Dim c As New EnumLocalizer.EnumTypeConverter(GetType(EnumCallType))
        Return c.ConvertToString(ct)
    End Function
    ''' <summary>
    ''' Returns a new object each time. Nothing is cached per connection.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlConnection) As CallItems
        Return New CallItems(cn)
    End Function
End Class
