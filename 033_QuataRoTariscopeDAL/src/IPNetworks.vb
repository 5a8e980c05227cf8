' Data access for IP networks, running stored procedures on the connection passed in, which must
' be open before any call. Add, Delete and Save read an integer from the command's first
' parameter, and Details and Load map rows to IPNetwork.
Imports Microsoft.Data.SqlClient

Public Class IPNetworks
    Private ReadOnly cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Add(ByVal ProviderID As Integer, ByVal Network As String, ByVal Mask As String, Description As String, ByVal CategoryID As Integer, ByVal TarifID As Integer) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_ipnetworkadd", True)
        cmd.Parameters("@providerid").Value = ProviderID
        cmd.Parameters("@network").Value = Network
        cmd.Parameters("@mask").Value = Mask
        cmd.Parameters("@description").Value = Description
        cmd.Parameters("@categoryid").Value = CategoryID
        cmd.Parameters("@tarifid").Value = TarifID
        cmd.ExecuteNonQuery()
        ' The first parameter is read as the new row's ID, so NewCommand must place the
        ' procedure's output or return value at index 0.
        Return CType(cmd.Parameters(0).Value, Integer)
    End Function

    Public Function Details(id As Integer) As IPNetwork
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_ipnetworkdetails", True)
        cmd.Parameters("@id").Value = id
        Using rs = cmd.ExecuteReader
            ' Only the first row is mapped; with no row the reader closes and Nothing is returned.
            If rs.Read Then Return New IPNetwork(rs)
        End Using
        Return Nothing
    End Function

    Public Function Load(ByVal ProviderId As Integer) As List(Of IPNetwork)
        Dim lst As New List(Of IPNetwork)
        ' Uses the same details procedure as Details but filters by provider, so every row for
        ' that provider is returned.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_ipnetworkdetails", True)
        cmd.Parameters("@providerid").Value = ProviderId
        Using rs = cmd.ExecuteReader
            Do While rs.Read
                lst.Add(New IPNetwork(rs))
            Loop
        End Using
        Return lst
    End Function

    Public Function Delete(ByVal item As IPNetwork) As Boolean
        Return (Delete(item.ID))
    End Function

    Public Function Delete(ByVal id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_ipnetworkdelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        ' Any count above zero means success; zero means nothing matched the ID.
        Return CType(cmd.Parameters(0).Value, Integer) > 0
    End Function

    Public Function Save(itm As IPNetwork) As Boolean
        ' Only existing rows can be saved; new networks go through Add. ProviderID is not sent, so
        ' a save cannot move a network to another provider.
        If itm.ID > 0 Then
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_ipnetworksave", True)
            cmd.Parameters("@id").Value = itm.ID
            cmd.Parameters("@network").Value = itm.Network
            cmd.Parameters("@mask").Value = itm.Mask
            cmd.Parameters("@tarifid").Value = itm.TarifID
            cmd.Parameters("@categoryid").Value = itm.CategoryID
            cmd.Parameters("@description").Value = itm.Description
            cmd.ExecuteNonQuery()
            Return CType(cmd.Parameters(0).Value, Integer) > 0
        Else
            Throw New Exception("Cannot update nonexisting item")
        End If
    End Function

    Public Shared Function Instance(ByVal cn As SqlConnection) As IPNetworks
        Return New IPNetworks(cn)
    End Function
End Class
