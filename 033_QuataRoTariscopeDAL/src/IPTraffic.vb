' Manages number ranges for PBXs through stored procedures on one shared open connection. Load and
' LoadAll read ranges for one PBX or for every PBX under a parent node, Add, Save and Delete
' change single ranges, and GetDNRangeID finds which range holds a number or IP address.
Imports QuataRo.Shared.Components
Imports Microsoft.Data.SqlClient

Public Class IPTraffic
    Private ReadOnly cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function LoadAll(ParentNodeID As Integer) As List(Of DNRange)
        Dim lst As New List(Of DNRange)
        If cn IsNot Nothing Then
            ' One command is reused for every PBX, changing only @pbxid; each reader must close
            ' before the next run, which the Using ensures on the shared connection.
            Dim pbxs = New PBXs(cn).Load(ParentNodeID)
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
            For Each pbx As PBX In pbxs
                cmd.Parameters("@pbxid").Value = pbx.ID
                Using rs = cmd.ExecuteReader
                    Do While rs.Read
                        lst.Add(New DNRange(rs))
                    Loop
                End Using
            Next
            Return lst
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    Public Function Load(ByVal PBXID As Integer) As List(Of DNRange)
        Dim lst As New List(Of DNRange)
        ' Unlike Add, Save and Delete, the load methods check the connection and throw a plain
        ' error when it is missing.
        If cn IsNot Nothing Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
            cmd.Parameters("@pbxid").Value = PBXID
            Using rs = cmd.ExecuteReader
                Do While rs.Read
                    lst.Add(New DNRange(rs))
                Loop
            End Using
            Return lst
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    Public Function Add(ByVal PBXID As Integer, ByVal Name As String, ByVal Type As Integer, ByVal FromStr As String, ByVal ToStr As String) As Integer
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dnplaneadd", True)
        cmd.Parameters("@pbxid").Value = PBXID
        cmd.Parameters("@name").Value = Name
        cmd.Parameters("@type").Value = Type
        cmd.Parameters("@from").Value = FromStr
        cmd.Parameters("@to").Value = ToStr
        cmd.ExecuteNonQuery()
        Return CType(cmd.Parameters(0).Value, Integer)
    End Function

    Public Function Save(ByVal itm As DNRange) As Boolean
        ' A new range (ID 0 or below) is rejected here and must be created with Add.
        If itm.ID > 0 Then
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanesave", True)
            cmd.Parameters("@id").Value = itm.ID
            cmd.Parameters("@name").Value = itm.Name
            cmd.Parameters("@type").Value = itm.Type
            cmd.Parameters("@from").Value = itm.FromStr
            cmd.Parameters("@to").Value = itm.ToStr
            cmd.ExecuteNonQuery()
            Return CType(cmd.Parameters(0).Value, Integer) > 0
        Else
            Throw New Exception("Cannot update nonexisting currency")
        End If
    End Function

    Public Function Details(ByVal id As Integer) As DNRange
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dnplanedetails", True)
        cmd.Parameters("@id").Value = id
        Using rs = cmd.ExecuteReader
            If rs.Read Then Return New DNRange(rs)
        End Using
        Return Nothing
    End Function

    Public Function Delete(ByVal item As DNRange) As Boolean
        Return (Delete(item.ID))
    End Function

    Public Function Delete(ByVal id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dnplanedelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        Return CType(cmd.Parameters(0).Value, Integer) > 0
    End Function

    Public Function GetDNRangeID(ByVal DN As String, ByVal PBXID As Integer) As Integer
        ' The input must be all digits or an IP address; anything else gives 0 without touching
        ' the database.
        If (DN.IsNumeric Or Validators.IsIP(DN)) Then
            Dim d As Long
            If Validators.IsIP(DN) Then
                ' An IP address is turned into a number by the database, so it can be compared
                ' with the numeric bounds.
                d = ConvertIP(DN)
            Else
                d = CLng(DN)
            End If
            ' Ranges are reloaded on every call and scanned in order with inclusive bounds; the
            ' first match wins. For example, "105" against a range of 100 to 199 returns that
            ' range's ID.
            For Each r As DNRange In Load(PBXID)
                If d >= r.FromDN And d <= r.ToDN Then
                    Return r.ID
                End If
            Next
            ' Zero means no range contains the number, the same result as invalid input.
            Return 0
        Else
            Return 0
        End If
    End Function

    Public Function ConvertIP(ByVal ip As String) As Long
        Dim cmd = MSSQL.NewCommand(cn, "ab_convertip", True)
        cmd.Parameters("@ip").Value = ip
        cmd.ExecuteNonQuery()
        ' The converted value comes back in the @iplong output parameter, which is read after the
        ' procedure runs.
        Return CLng(cmd.Parameters("@iplong").Value)
    End Function

    Public Shared Function Instance(ByVal cn As SqlConnection) As IPTraffic
        Return New IPTraffic(cn)
    End Function
End Class
