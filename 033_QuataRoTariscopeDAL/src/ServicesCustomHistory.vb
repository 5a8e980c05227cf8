' ServicesCustomHistory keeps, for each abonent and service pair, a dated history of custom fee
' entries. Every operation runs a named stored procedure on the connection passed in at
' construction. Add, Delete, Save and AddFirst read their result from the first parameter of the
' command. For Add and AddFirst that value is the new row's id, and AddFirst passes it straight to
' Details. Before the first entry of a pair is stored, Add creates a hidden baseline row through
' AddFirst, which gives the pair a zero fee with factor 1 from an early date. GetCurrentFeeAmount
' chooses between this custom history and the service's general fee.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

Public Class ServicesCustomHistory
    Private ReadOnly cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function GetFeeAmount(AbonentID As Integer, ServiceID As Integer, Optional FromDate As Date = Nothing) As Decimal
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customgetfeeamount", True)

        With cm
            .Parameters("@abonentid").Value = AbonentID
            .Parameters("@serviceID").Value = ServiceID
            ' An omitted FromDate arrives as Date's default value, which equals Nothing. Such a
            ' call sends the fixed string "1899-01-01" instead, and any real date is sent as
            ' given.
            If FromDate <> Nothing Then
                .Parameters("@fromdate").Value = FromDate
            Else
                .Parameters("@fromdate").Value = "1899-01-01"
            End If

            .Parameters("@fee").Value = 0
            .ExecuteNonQuery()
            Return CDec(.Parameters("@fee").Value)
        End With
    End Function
    ''' <summary>
    ''' Returns the first row the procedure yields, or Nothing when it yields none.
    ''' </summary>
    Public Function Details(id As Integer) As ServicesCustomHistoryItem
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customhistorydetail", True)

        cm.Parameters("@id").Value = id

        Using rs = cm.ExecuteReader
            If rs.Read Then
                Return New ServicesCustomHistoryItem(rs)
            End If
        End Using

        Return Nothing
    End Function
    Public Function Load(AbonentID As Integer, ServiceID As Integer, Optional IncludeInvisible As Boolean = False) As List(Of ServicesCustomHistoryItem)
        Dim ret = New List(Of ServicesCustomHistoryItem)
        ' With IncludeInvisible set, the "_withinvis" procedure is used so that hidden baseline
        ' rows are listed as well.
        Dim cm = MSSQL.NewCommand(cn, If(IncludeInvisible, "ab_mc_service_customhistorylist_withinvis", "ab_mc_service_customhistorylist"), True)

        Try
            cm.Parameters("@serviceid").Value = ServiceID
            cm.Parameters("@abonentid").Value = AbonentID
        Catch
        End Try

        Using rs = cm.ExecuteReader
            While rs.Read
                ret.Add(New ServicesCustomHistoryItem(rs))
            End While
        End Using

        Return ret
    End Function
    Public Function Add(AbonentID As Integer, ServiceID As Integer, FeeAmount As Decimal, FromDate As Date) As Integer
        ' Invisible rows are included in this count. Otherwise a pair that has only its hidden
        ' baseline would get a second baseline on every Add.
        Dim lst = Load(AbonentID, ServiceID, True)

        If lst.Count = 0 Then AddFirst(AbonentID, ServiceID)

        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customhistoryadd", True)

        cm.Parameters("@abonentid").Value = AbonentID
        cm.Parameters("@serviceid").Value = ServiceID
        cm.Parameters("@feeamount").Value = FeeAmount
        cm.Parameters("@fromdate").Value = FromDate
        ' Ordinary entries are stored with invisible 0, while the baseline written by AddFirst
        ' uses 1.
        cm.Parameters("@invisible").Value = 0

        cm.ExecuteNonQuery()
        Return CInt(cm.Parameters(0).Value)
    End Function
    Public Function Delete(ID As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customhistorydelete", True)
        cm.Parameters("@id").Value = ID
        cm.ExecuteNonQuery()
        ' Returns True only when the first parameter comes back greater than zero.
        Return CInt(cm.Parameters(0).Value) > 0
    End Function
    Public Function Delete(item As ServicesCustomHistoryItem) As Boolean
        Return Delete(item.ID)
    End Function
    ''' <summary>
    ''' Only the fee, date and factor fields are sent, keyed by ID. AbonentID, ServiceID and
    ''' Invisible cannot be changed through this method.
    ''' </summary>
    Public Function Save(item As ServicesCustomHistoryItem) As Integer
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customhistorysave", True)

        With cm.Parameters
            .Item("@id").Value = item.ID
            .Item("@feeamount").Value = item.FeeAmount
            .Item("@fromdate").Value = item.FromDate
            .Item("@factor").Value = item.Factor
            .Item("@isfactor").Value = item.IsFactor
        End With

        cm.ExecuteNonQuery()
        Return CInt(cm.Parameters(0).Value)
    End Function
    Public Function GetCurrentFeeAmount(IsCustom As Boolean, ServiceID As Integer, AbonentID As Integer) As Decimal
        If IsCustom Then
            ' Both branches ask for the fee in effect at Date.Now.
            Return GetFeeAmount(AbonentID, ServiceID, Date.Now)
        Else
            Return Services.Instance(cn).GetFeeAmount(ServiceID, Date.Now)
        End If
    End Function
    Private Sub AddFirst(AbonentID As Integer, ServiceID As Integer)
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_service_customhistoryadd", True)

        cm.Parameters("@abonentid").Value = AbonentID
        cm.Parameters("@serviceid").Value = ServiceID
        cm.Parameters("@feeamount").Value = 0
        cm.Parameters("@fromdate").Value = New Date(1900, 1, 1)
        cm.Parameters("@invisible").Value = 1

        cm.ExecuteNonQuery()
        Dim id = CInt(cm.Parameters(0).Value)

        ' The add procedure takes no factor, so the baseline's IsFactor and Factor of 1 are
        ' written by reading the new row back and saving it. If Details finds no row, item is
        ' Nothing and setting IsFactor throws.
        Dim item = Details(id)
        item.IsFactor = 1
        item.Factor = 1
        Save(item)
    End Sub


    ''' <summary>
    ''' Builds a new instance on every call, and nothing is cached between calls.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As ServicesCustomHistory
        Return New ServicesCustomHistory(cn)
    End Function
End Class
