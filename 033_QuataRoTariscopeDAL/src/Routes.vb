''' <summary>
''' Loads, adds, updates and deletes routes through stored procedures on the connection passed to
''' the constructor. Queries built with the False flag get their parameters added with AddWithValue.
''' Commands built with True assign parameters that are already present, by name. Write methods
''' report the value left in the command's first parameter. Rows become Route objects either through
''' MSSQL.GetList or through the Route record constructor.
''' </summary>
Public Class Routes

    Private cn2 As Microsoft.Data.SqlClient.SqlConnection

    Public Sub New(cn As Microsoft.Data.SqlClient.SqlConnection)
        Me.cn2 = cn
    End Sub

    Public Function Load(ParentPBX As PBX) As List(Of Route)
        Return Load(ParentPBX.ID)
    End Function
    Public Function Load(ParentPBXID As Integer) As List(Of Route)
        Dim lst As List(Of Route)
        With MSSQL.NewCommand(cn2, "ab_mc_routedetails", False)
            .Parameters.AddWithValue("@pbxid", ParentPBXID)
            Using rs As Microsoft.Data.SqlClient.SqlDataReader = .ExecuteReader
                lst = MSSQL.GetList(Of Route)(rs)
            End Using
        End With
        Return lst
    End Function

    Public Function Save(r As Route) As Integer
        With MSSQL.NewCommand(cn2, "ab_mc_routesave", True)
            .Parameters("@id").Value = r.ID
            .Parameters("@name").Value = r.Name
            .Parameters("@accesscode").Value = r.AccessCode
            .Parameters("@callproviderid").Value = r.CallProviderID
            .Parameters("@abonentid").Value = r.AbonentID
            .Parameters("@hardwareid").Value = r.HardwareID
            .Parameters("@credittype").Value = r.CreditType
            .Parameters("@credit").Value = r.Credit
            .Parameters("@isremotecabinet").Value = r.IsRemoteCabinet
            .Parameters("@remotecode").Value = r.RemoteCode
            .Parameters("@callproviderid2").Value = r.CallProviderID2
            .Parameters("@linkedpbxid").Value = r.LinkedPBXID
            .Parameters("@calltype").Value = r.CallType
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    Public Function SaveItem(itm As Route, ByVal NewValue As String) As Boolean
        With MSSQL.NewCommand(cn2, "ab_mc_routeupdate", True)
            .Parameters("@id").Value = itm.ID
            Select Case itm.ItemType
                Case Route.RouteTypeEnum.Unknown, Route.RouteTypeEnum.AllRoutes, Route.RouteTypeEnum.AllGateways
                    Return False
                Case Route.RouteTypeEnum.Gateway
                    .Parameters("@gateway").Value = NewValue
                Case Route.RouteTypeEnum.Route
                    .Parameters("@route").Value = CInt(NewValue)
                Case Route.RouteTypeEnum.Trunk
                    .Parameters("@trunk").Value = CInt(NewValue)
            End Select
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function Delete(rt As Route) As Boolean
        Return Delete(rt.ID)
    End Function
    Public Function Delete(id As Integer) As Boolean
        With MSSQL.NewCommand(cn2, "ab_mc_routedelete", True)
            .Parameters("@id").Value = id
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function Details(routeid As Integer) As Route
        With MSSQL.NewCommand(cn2, "ab_mc_routedetails", False)
            .Parameters.AddWithValue("@id", DBNull.Value)
            .Parameters("@id").Value = routeid
            Using rs As Microsoft.Data.SqlClient.SqlDataReader = .ExecuteReader()
                If rs.Read() Then
                    Return New Route(rs)
                End If
            End Using
        End With
        Return Nothing
    End Function

    Public Function GetChilds(Optional ID As Integer = 0, Optional PBXID As Integer = 0, Optional ShowGateways As Boolean = False) As List(Of Route)
        With MSSQL.NewCommand(cn2, "ab_mc_routegetchilds", False)
            If ID > 0 Then
                .Parameters.AddWithValue("@id", ID)
            End If
            If PBXID > 0 Then
                .Parameters.AddWithValue("@pbxid", PBXID)
            End If
            .Parameters.AddWithValue("@showgateways", ShowGateways)
            Dim lst As New List(Of Route)
            Using rs As Microsoft.Data.SqlClient.SqlDataReader = .ExecuteReader()
                While rs.Read()
                    lst.Add(New Route(rs))
                End While
            End Using
            Return lst
        End With
    End Function

    ''' <summary>
    ''' Route and Trunk default to -1 when not supplied. The new record's value is returned from the
    ''' first parameter.
    ''' </summary>
    Public Function Add(PBXID As Integer, Optional Route As Integer = -1, Optional Trunk As Integer = -1) As Integer
        With MSSQL.NewCommand(cn2, "ab_mc_routeadd", True)
            .Parameters("@pbxid").Value = PBXID
            .Parameters("@route").Value = Route
            .Parameters("@trunk").Value = Trunk
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function


    Public Function AddGateway(PBXID As Integer, Optional Gateway As String = "") As Integer
        Using cmd = MSSQL.NewCommand(cn2, "ab_mc_routeadd", True)
            With cmd
                .Parameters("@pbxid").Value = PBXID
                .Parameters("@route").Value = -2
                .Parameters("@gateway").Value = Gateway
                .ExecuteNonQuery()
                Return .Parameters(0).Value
            End With
        End Using
    End Function

    ''' <summary>
    ''' Equivalent to New Routes(cn).
    ''' </summary>
    Public Shared Function Instance(cn As Microsoft.Data.SqlClient.SqlConnection) As Routes
        Return New Routes(cn)
    End Function


End Class
