' Writes audit events through the stored procedure ab_addeventrecord, and defines AuditInfo, a row
' type for reading audit records back.
Imports Microsoft.Data.SqlClient

Public Class AuditInfoController
    Private cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Built on the first Add and kept for later calls on this instance. Each call overwrites all
    ''' three parameter values before running it.
    ''' </summary>
    Private cmdAdd As SqlCommand = Nothing
    Public Function Add(ByVal eventtype As AuditEventTypeEnum, Optional ByVal ConfigName As String = "", Optional ByVal Description As String = "") As Integer
        If cmdAdd Is Nothing Then
            cmdAdd = MSSQL.NewCommand(cn, "ab_addeventrecord",True)
        End If

        With cmdAdd
            .Parameters("@eventtype").Value = eventtype
            .Parameters("@configname").Value = ConfigName
            .Parameters("@description").Value = Description

            .ExecuteNonQuery()

            ' The method's result is whatever the first parameter holds after the procedure runs.
            Return .Parameters(0).Value
        End With
    End Function

    Public Shared Function Instance(ByVal cn As SqlConnection) As AuditInfoController
        Return New AuditInfoController(cn)
    End Function
End Class

<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class AuditInfo
    Public Property ID() As Long
    Public Property ItemDate() As DateTime?
    Public Property EventType() As AuditEventTypeEnum
    Public Property ComputerName() As String
    Public Property ApplicationName() As String
    Public Property UserName() As String
    Public Property Description() As String
    Public Property TableName() As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Column names differ from property names: RecDate fills ItemDate and UserID fills UserName.
    ''' Text columns go through ToString, so a DBNull value becomes an empty string.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        With rs
            ID = .Item("ID")
            ItemDate = .Item("RecDate")
            EventType = .Item("EventType")
            ComputerName = .Item("ComputerName").ToString
            ApplicationName = .Item("ApplicationName").ToString
            UserName = .Item("UserID").ToString
            Description = .Item("Description").ToString
            TableName = .Item("TableName").ToString
        End With

    End Sub
End Class
