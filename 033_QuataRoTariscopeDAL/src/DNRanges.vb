' Reads and edits DN ranges of PBXes through stored procedures on one SqlConnection held for the
' object's life. LoadAll first gets the PBXs of a node, then runs the details procedure once per
' PBX. Load runs the same procedure for one PBX, and Details runs it for one range ID.
' GetDNRangeID builds on Load, and on ConvertIP for IP text, to find which range holds a value.
' Add, Save and Delete take their result from the command's first parameter after execution.
Imports Microsoft.Data.SqlClient

Public Class DNRanges
    Private ReadOnly cn As SqlConnection
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function LoadAll(ParentNodeID As Integer) As List(Of DNRange)
        Dim lst = New List(Of DNRange)
        Dim PBXes = New PBXs(cn).Load(ParentNodeID)

        ' One command serves every PBX and only @pbxid changes. Using closes each reader before
        ' the next run on the same connection. Rows are appended in PBX order, and a node with no
        ' PBXs gives an empty list.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
        For Each PBX In PBXes
            cmd.Parameters("@pbxid").Value = PBX.ID
            Using rs = cmd.ExecuteReader
                While rs.Read
                    lst.Add(New DNRange(rs))
                End While
            End Using
        Next
        Return lst
    End Function
    Public Function Load(PBXID As Integer) As List(Of DNRange)
        Dim lst As List(Of DNRange) = New List(Of DNRange)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
        cmd.Parameters("@pbxid").Value = PBXID
        Using rs As SqlDataReader = cmd.ExecuteReader
            While rs.Read
                lst.Add(New DNRange(rs))
            End While
        End Using
        Return lst
    End Function

    Public Function Add(PBXID As Integer, Name As String, Type As Integer, FromStr As String, ToStr As String) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplaneadd", True)
        cmd.Parameters("@pbxid").Value = PBXID
        cmd.Parameters("@name").Value = Name
        cmd.Parameters("@type").Value = Type
        cmd.Parameters("@from").Value = FromStr
        cmd.Parameters("@to").Value = ToStr
        cmd.ExecuteNonQuery()
        ' The value of the command's first parameter after execution is returned as the result.
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function Save(itm As DNRange) As Boolean
        ' Only items with a positive ID are written; an ID of zero or less throws instead.
        If itm.ID > 0 Then
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanesave", True)
            cmd.Parameters("@id").Value = itm.ID
            cmd.Parameters("@name").Value = itm.Name
            cmd.Parameters("@type").Value = itm.Type
            cmd.Parameters("@from").Value = itm.FromStr
            cmd.Parameters("@to").Value = itm.ToStr
            cmd.ExecuteNonQuery()
            ' True when the first parameter is above zero after execution.
            Return CInt(cmd.Parameters(0).Value) > 0
        Else
            Throw New Exception("Cannot update nonexisting currency")
        End If
    End Function

    Public Function Details(id As Integer) As DNRange
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
        cmd.Parameters("@id").Value = id
        Using rs = cmd.ExecuteReader
            If rs.Read Then
                Return New DNRange(rs)
            End If
        End Using
        Return Nothing
    End Function

    Public Function Delete(item As DNRange) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanedelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function GetDNRangeID(DN As String, PBXID As Integer) As Integer
        ' An IP string is tested first, so it goes through ConvertIP rather than CLng. Ranges are
        ' scanned in load order, and the first whose FromDN..ToDN holds the value wins, with both
        ' ends included. For example, "1050" against a range of 1000 to 1099 returns that range's
        ' ID. Text that is neither numeric nor an IP, or that matches no range, gives 0.
        If DN.IsNumeric OrElse [Shared].Components.Validators.IsIP(DN) Then
            Dim TestVal As Long
            If [Shared].Components.Validators.IsIP(DN) Then
                TestVal = ConvertIP(DN)
            Else
                TestVal = CLng(DN)
            End If
            For Each itm In Load(PBXID)
                If TestVal >= itm.FromDN AndAlso TestVal <= itm.ToDN Then
                    Return itm.ID
                End If
            Next
            Return 0
        Else
            Return 0
        End If
    End Function

    Public Function ConvertIP(ip As String) As Long
        Dim cmd = MSSQL.NewCommand(cn, "ab_convertip", True)
        cmd.Parameters("@ip").Value = ip
        cmd.ExecuteNonQuery()
        Return CLng(cmd.Parameters("@iplong").Value)
    End Function

    Public Shared Function Instance(cn As SqlConnection) As DNRanges
        Return New DNRanges(cn)
    End Function
End Class
