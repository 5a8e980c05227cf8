' Loads, adds, saves, reads and deletes prefix rules through stored procedures on a connection
' held from construction. Rows become Prefix objects through the Prefix row constructor. The write
' methods take either separate values or a Prefix, and report their result through the command's
' first parameter after execution. Only Load checks that a connection was given.
Option Explicit On
Imports Microsoft.Data.SqlClient

Public Class Prefixes

    Private cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub


    Public Function Load(ByVal PBXID As Integer) As Generic.List(Of Prefix)
        Dim lst As New Generic.List(Of Prefix)
        ' Without a connection the method throws instead of returning an empty list, so an empty
        ' result means the query found no rows.
        If cn IsNot Nothing Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_prefixdetails", True)
            ' Shares the details procedure with Details, which sets @id instead of @pbxid.
            cmd.Parameters("@pbxid").Value = PBXID
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    lst.Add(New Prefix(rs))
                End While
            End Using
            Return lst
        End If
        Throw New Exception("Please set valid connection")
    End Function

    Public Function Add(ByVal PBXID As Integer, ByVal Name As String, ByVal code As String, ByVal ReplaceTo As String, _
                        ByVal ProviderID As Integer, ByVal IsMask As Boolean, ByVal NumberLength As Integer, ByVal FromDate As System.DateTime, _
                        ByVal ToDate As System.DateTime, ByVal IsIncoming As Boolean, ByVal IsSaved As Boolean) As Integer
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_prefixadd", True)
        ' Parameters are assigned by name, not added, so the command from NewCommand has to
        ' contain each of them already; a name that is not there throws.
        cmd.Parameters("@pbxid").Value = PBXID
        cmd.Parameters("@name").Value = Name
        cmd.Parameters("@code").Value = code
        cmd.Parameters("@replaceto").Value = ReplaceTo
        cmd.Parameters("@providerid").Value = ProviderID
        cmd.Parameters("@ismask").Value = IsMask
        cmd.Parameters("@numberlength").Value = NumberLength
        cmd.Parameters("@fromdate").Value = FromDate
        cmd.Parameters("@todate").Value = ToDate
        ' Direction is stored as Type 1 for incoming and 0 otherwise, the same mapping
        ' Prefix.IsIncoming uses.
        cmd.Parameters("@type").Value = If(IsIncoming, 1, 0)
        cmd.Parameters("@issaved").Value = IsSaved
        cmd.ExecuteNonQuery()
        ' The first parameter is read after execution and returned as the result of the add.
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function Save(ByVal itm As Prefix) As Boolean
        ' Only prefixes with a positive ID can be saved; an ID of 0 or less throws rather than
        ' inserting.
        If itm.ID > 0 Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_prefixsave", True)
            cmd.Parameters("@id").Value = itm.ID
            cmd.Parameters("@name").Value = itm.Name
            cmd.Parameters("@code").Value = itm.Code
            cmd.Parameters("@replaceto").Value = itm.ReplaceTo
            cmd.Parameters("@providerid").Value = itm.ProviderID
            cmd.Parameters("@ismask").Value = itm.IsMask
            cmd.Parameters("@numberlength").Value = itm.NumberLength
            cmd.Parameters("@fromdate").Value = itm.FromDate
            cmd.Parameters("@todate").Value = itm.ToDate
            cmd.Parameters("@type").Value = itm.Type
            cmd.Parameters("@issaved").Value = itm.IsSaved
            cmd.Parameters("@providername").Value = itm.ProviderName
            cmd.ExecuteNonQuery()
            ' True when the first parameter holds a value above zero after execution.
            Return (CInt(cmd.Parameters(0).Value) > 0)
        Else
            Throw New Exception("Cannot update")
        End If
    End Function


    Public Function Details(ByVal id As Integer) As Prefix
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_prefixdetails", True)
        cmd.Parameters("@id").Value = id
        Using rs As SqlDataReader = cmd.ExecuteReader
            If rs.Read Then
                Return New Prefix(rs)
            End If
        End Using
        ' Nothing when no row matches the id.
        Return Nothing
    End Function


    Public Function Delete(ByVal item As Prefix) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(ByVal id As Integer) As Boolean
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_prefixdelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        Return (CInt(cmd.Parameters(0).Value) > 0)
    End Function


    Public Shared Function Instance(ByVal cn As SqlConnection) As Prefixes
        Return New Prefixes(cn)
    End Function


End Class
