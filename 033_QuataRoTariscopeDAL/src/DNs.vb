' Reads and writes phone numbers on SQL Server through one connection passed in at construction.
' It uses stored procedures for add, update, delete, details, lists, search and free-number
' lookups, and parameterised inline SQL for the two existence lookups. Several commands are
' created on first use and kept in fields, so later calls on the same instance only reset
' parameter values. The class never opens or closes the connection, so it must be open for every
' call.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient

Imports QuataRo.Shared.Components.DAL

Public Class DNs
  Public Const ViewName As String = "ab_mc_dns"

  ''' <summary>
  ''' Cached commands, each created by the first call that needs it; cmdAdd is shared by Save and
  ''' Save1, while Add keeps its own command for the same procedure.
  ''' </summary>
  Private cmdAdd As SqlCommand = Nothing
  Private cmdDNAdd As SqlCommand = Nothing
  Private cmdDNListFree As SqlCommand = Nothing
  Private cmdFindByDN As SqlCommand = Nothing
  Private cmdSave As SqlCommand = Nothing

  Private ReadOnly cn As SqlConnection

  Public Sub New(ByVal cn As SqlConnection)
    Me.cn = cn
  End Sub

  Public Shared Function Instance(ByVal cn As SqlConnection) As DNs
    Return New DNs(cn)
  End Function

  ''' <summary>
  ''' Only abonent, number and PBX are set; number and PBX pass through DALHelper.ValidateParameter
  ''' before binding. The result is the first parameter's value after execution.
  ''' </summary>
  Public Function Add(ByVal PBXID As Integer?, ByVal AbonentID As Integer, ByVal dn As String) As Integer
    If cmdDNAdd Is Nothing Then
      cmdDNAdd = MSSQL.NewCommand(cn, "ab_mc_dnadd", True)
    End If
    With cmdDNAdd
      .Parameters("@abonentid").Value = AbonentID
      .Parameters("@dn").Value = DALHelper.ValidateParameter(dn)
      .Parameters("@pbxid").Value = DALHelper.ValidateParameter(PBXID)
      .ExecuteNonQuery()
      Add = CInt(.Parameters(0).Value)
    End With
  End Function

  Public Function Delete(ByVal ID As Integer) As Boolean
    With MSSQL.NewCommand(cn, "ab_mc_dndelete", True)
      .Parameters("@id").Value = ID
      .ExecuteNonQuery()
      ' True only when the first parameter holds a value above zero after the procedure runs.
      Return CInt(.Parameters(0).Value) > 0
    End With
  End Function

  Public Function Delete(ByVal itm As DN) As Boolean
    Return Delete(itm.ID)
  End Function

  ''' <summary>
  ''' Built without the flag the cached commands use, so the id parameter is added here instead of
  ''' set by name; only the first row is read, and no row gives Nothing.
  ''' </summary>
  Public Function Details(ByVal ID As Integer) As DN
    With MSSQL.NewCommand(cn, "ab_mc_dndetails", False)
      .Parameters.AddWithValue("@id", ID)
      Using rs As SqlDataReader = .ExecuteReader()
        Return If(rs.Read(), New DN(CType(rs, IDataRecord)), Nothing)
      End Using
    End With
  End Function

  ''' <summary>
  ''' The abonent filter and its parameter are added only for an AbonentID above zero, so 0 searches
  ''' all abonents on that PBX; the first ID found is returned, or 0.
  ''' </summary>
  Public Function Find(ByVal PBXID As Integer, ByVal DN As String, Optional ByVal AbonentID As Integer = 0) As Integer
    Dim sql As String = "SELECT ID FROM DNs WHERE DN=@dn AND PBXID=@pbxid"
    If AbonentID > 0 Then
      sql &= " AND AbonentID=@abonentid"
    End If

    With New SqlCommand(sql, cn)
      .Parameters.AddWithValue("@dn", DN)
      .Parameters.AddWithValue("@pbxid", PBXID)
      If AbonentID > 0 Then
        .Parameters.AddWithValue("@abonentid", AbonentID)
      End If

      Using rs As SqlDataReader = .ExecuteReader()
        If rs.Read() Then
          Return rs.GetInt32(0)
        Else
          Return 0
        End If
      End Using
    End With
  End Function

  ''' <summary>
  ''' Each row becomes a partly filled Abonent, with the AbonentName column stored in LastName.
  ''' </summary>
  Public Function FindAll(ByVal text As String, ByVal ParentId As Integer) As List(Of Abonent)
    With MSSQL.NewCommand(cn, "[ab_mc_dnsearch]", True)
      .Parameters("@search").Value = text
      .Parameters("@departmentid").Value = ParentId
      Dim ret As New List(Of Abonent)
      Using rs As SqlDataReader = .ExecuteReader()
        While rs.Read()
          ret.Add(New Abonent() With { _
                 .ID = DataReader.GetInt32Value(rs, "ID"), _
                 .LastName = DataReader.GetStringValue(rs, "AbonentName"), _
                 .FirstDN = DataReader.GetStringValue(rs, "DN"), _
                 .DepartmentName = DataReader.GetStringValue(rs, "DepartmentName"), _
                 .Information = DataReader.GetStringValue(rs, "Information") _
             })
        End While
      End Using

      Return ret
    End With
  End Function

  ''' <summary>
  ''' The answer comes back in the first parameter rather than a result set, which is why
  ''' ExecuteNonQuery is enough.
  ''' </summary>
  Public Function FindByDN(ByVal AbonentID As Integer, ByVal DN As String) As Integer
    If cmdFindByDN Is Nothing Then
      cmdFindByDN = MSSQL.NewCommand(cn, "ab_mc_dnidbydn", True)
    End If
    With cmdFindByDN
      .Parameters("@abonentid").Value = AbonentID
      .Parameters("@dn").Value = DN
      .ExecuteNonQuery()
      Return CInt(.Parameters(0).Value)
    End With
  End Function


  Public Function FindExistingDn(ByVal PBXID As Integer?, ByVal NodeId As Integer?, ByVal DN As String, ByVal FromDate As Date?, ByVal ToDate As Date?) As Integer
    ' Scoped by PBX when PBXID has a value, otherwise by node. The three BETWEEN tests together
    ' catch every overlap: against a stored period of days 10 to 20, a query of days 5 to 12
    ' matches on FromDate, 15 to 30 on ToDate, and 12 to 14 on the third test. A stored NULL date
    ' makes its BETWEEN tests not true.
    Dim cmd As New SqlCommand(String.Format("SELECT DNID FROM dbo.ab_mc_dns AS D WHERE DN=@dn AND {0} AND (FromDate BETWEEN @fromdate AND @todate OR ToDate BETWEEN @fromdate AND @todate OR @fromdate BETWEEN FromDate AND ToDate)", If(PBXID.HasValue, "PBXID=@pbxid", "NodeId=@nodeid")), cn)
    cmd.Parameters.AddWithValue("@dn", DN)
    If PBXID.HasValue Then
      cmd.Parameters.AddWithValue("@pbxid", PBXID)
    End If
    If NodeId.HasValue Then
      cmd.Parameters.AddWithValue("@nodeid", NodeId)
    End If
    ' Nothing on either side is widened to Abonents.MinConnectDate or MaxDisconnectDate, the same
    ' defaults DN.FromDateValue and ToDateValue use, so it means unbounded.
    cmd.Parameters.AddWithValue("@fromdate", FromDate.GetValueOrDefault(Abonents.MinConnectDate))
    cmd.Parameters.AddWithValue("@todate", ToDate.GetValueOrDefault(Abonents.MaxDisconnectDate))
    Using rs As SqlDataReader = cmd.ExecuteReader
      If rs.Read Then
        Return rs.GetInt32(0)
      Else
        Return 0
      End If
    End Using
  End Function

  Public Function GetFreeDNs(ByVal DNRangeID As DNRange, ByVal RecDate As Date) As List(Of DN)
    If cmdDNListFree Is Nothing Then
      cmdDNListFree = MSSQL.NewCommand(cn, "ab_mc_dnlistfree", True)
    End If
    Dim DNList As New List(Of DN)
    With cmdDNListFree
      Dim itm As DN
      .Parameters("@dnplaneid").Value = DNRangeID.ID
      .Parameters("@recdate").Value = RecDate
      Using rs As SqlDataReader = .ExecuteReader()
        While rs.Read
          itm = New DN With {.AbonentID = 0, _
          .fc = DataReader.GetStringValue(rs, "DN"), _
          .FromDate = DataReader.GetNullableDate(rs, "FromDate"), _
          .ToDate = DataReader.GetNullableDate(rs, "ToDate"), _
          .PbxId = DNRangeID.PBXID, _
                  .Description = DataReader.GetStringValue(rs, "AbonentName") _
                  }
          DNList.Add(itm)
        End While
      End Using
    End With
    Return DNList
  End Function

  ''' <summary>
  ''' Each DN goes through ToAbonentObject, then gets LastName "-" and AbonentType -1; input order
  ''' is kept.
  ''' </summary>
  Public Function GetFreeDNsAsAbonents(ByVal Items As List(Of DN)) As List(Of Abonent)
    Dim AbonentItems As New List(Of Abonent)
    Dim Item As Abonent
    For Each itm As DN In Items
      Item = itm.ToAbonentObject
      Item.SetItem("LastName", "-")
      Item.AbonentType = -1
      AbonentItems.Add(Item)
    Next
    Return AbonentItems
  End Function

  Public Function Load(ByVal ParentAbonent As Abonent) As List(Of DN)
    Return Load(ParentAbonent.ID)
  End Function

  ''' <summary>
  ''' The Abonent overload relies on the True default, so it lists inactive numbers too.
  ''' </summary>
  Public Function Load(ByVal AbonentID As Integer, Optional ByVal ShowInactive As Boolean = True) As List(Of DN)
    Dim DNList As New List(Of DN)

    Dim dbcmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dnlist", False)
    dbcmd.Parameters.AddWithValue("@abonentid", AbonentID)
    dbcmd.Parameters.AddWithValue("@showinactive", ShowInactive)

    Dim dbr As New DbEnumerator(dbcmd.ExecuteReader(), True)
    While dbr.MoveNext()
      DNList.Add(New DN(CType(dbr.Current, IDataRecord)))
    End While

    Return DNList
  End Function

  Public Function Save(ByVal itm As DN) As Boolean
    ' An ID above zero updates the row; otherwise the row is added and the first parameter is
    ' written back to itm.ID, so saving the same object again updates it.
    If itm.ID > 0 Then
      If cmdSave Is Nothing Then
        cmdSave = MSSQL.NewCommand(cn, "ab_mc_dnsave", True)
      End If
      With cmdSave
        .Parameters("@id").Value = itm.ID
        .Parameters("@dn").Value = itm.fc
        .Parameters("@description").Value = itm.Description
        .Parameters("@fromdate").Value = DALHelper.ValidateParameter(itm.FromDate)
        .Parameters("@todate").Value = DALHelper.ValidateParameter(itm.ToDate)
        .Parameters("@abonentplaneid").Value = itm.AbonentPlaneID
        .Parameters("@pbxid").Value = itm.PbxId
        .Parameters("@extensiontype").Value = itm.NumberType
        .ExecuteNonQuery()
      End With
    Else
      If cmdAdd Is Nothing Then
        cmdAdd = MSSQL.NewCommand(cn, "ab_mc_dnadd", True)
      End If
      With cmdAdd
        .Parameters("@abonentid").Value = itm.AbonentID
        .Parameters("@dn").Value = itm.fc
        .Parameters("@description").Value = itm.Description
        ' The add path here always stores NULL dates, whatever FromDate and ToDate hold.
        .Parameters("@fromdate").Value = DBNull.Value
        .Parameters("@todate").Value = DBNull.Value
        ' A plane ID of 0 is sent as DBNull.
        .Parameters("@abonentplaneid").Value = If(itm.AbonentPlaneID = 0, DBNull.Value, CType(itm.AbonentPlaneID, Object))
        .Parameters("@pbxid").Value = itm.PbxId
        .Parameters("@extensiontype").Value = itm.NumberType
        .ExecuteNonQuery()
        itm.ID = CInt(.Parameters(0).Value)
      End With
    End If
    Return True
  End Function

  ''' <summary>
  ''' Always adds, sends the dates through DALHelper.ValidateParameter, and leaves itm.ID unchanged.
  ''' </summary>
  Public Function Save1(ByVal itm As DN) As Boolean
    If cmdAdd Is Nothing Then
      cmdAdd = MSSQL.NewCommand(cn, "ab_mc_dnadd", True)
    End If
    With cmdAdd
      .Parameters("@abonentid").Value = itm.AbonentID
      .Parameters("@dn").Value = itm.fc
      .Parameters("@description").Value = itm.Description
      .Parameters("@fromdate").Value = DALHelper.ValidateParameter(itm.FromDate)
      .Parameters("@todate").Value = DALHelper.ValidateParameter(itm.ToDate)
      .Parameters("@abonentplaneid").Value = If(itm.AbonentPlaneID = 0, DBNull.Value, CType(itm.AbonentPlaneID, Object))
      .Parameters("@pbxid").Value = itm.PbxId
      .Parameters("@extensiontype").Value = itm.NumberType
      .ExecuteNonQuery()
    End With
    Return True
  End Function

  ''' <summary>
  ''' Returns True whenever the procedure runs without an exception.
  ''' </summary>
  Public Function SetPrimary(ByVal id As Integer) As Boolean
    With MSSQL.NewCommand(cn, "ab_mc_dnsetprimary", True)
      .Parameters("@id").Value = id
      .ExecuteNonQuery()
    End With
    Return True
  End Function

End Class
