' Records and reads an abonent's account history, payments, orders, charges and invoices by
' running stored procedures on a connection passed to the constructor. Each method builds its own
' command with MSSQL.NewCommand and assigns named parameters. The Add methods and CommitOrder
' return the first parameter's value after execution, while read methods map reader rows into
' AccountItem, AccountSummaryItem, CallsSummaryItem and related objects. The Async variants start
' the query with BeginExecuteReader and pass the command itself as the async state, so the
' callback must end the call on that command and read the rows. Several calls set CommandTimeout
' to 0, which in ADO.NET means no time limit.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components

Public Class Accounts

    Private ReadOnly cn As SqlConnection
    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Shared Function Instance(cn As SqlConnection) As Accounts
        Return New Accounts(cn)
    End Function

    ''' <summary>
    ''' Like the other Add methods, the result is whatever the procedure leaves in the first
    ''' parameter, converted with CInt.
    ''' </summary>
    Public Function AddCardPayment(AbonentId As Integer, PinCode As String, Description As String) As Integer
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_addcardpayment", True)

        cmd.Parameters("@abonentid").Value = AbonentId
        cmd.Parameters("@pincode").Value = PinCode
        cmd.Parameters("@description").Value = Description

        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function AddCustomService(abonentId As Integer, recDate As Date, serviceId As Integer, amount As Decimal, count As Integer, description As String, dnId As Integer?) As Integer
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_addcustomservice", True)

        cmd.Parameters("@abonentid").Value = abonentId
        cmd.Parameters("@recdate").Value = recDate
        cmd.Parameters("@serviceid").Value = serviceId
        cmd.Parameters("@amount").Value = amount
        cmd.Parameters("@svc_usage").Value = count
        cmd.Parameters("@description").Value = description
        cmd.Parameters("@dnid").Value = DALHelper.ValidateParameter(dnId)

        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    ''' <summary>
    ''' PaymentSystem defaults to an empty string when the caller omits it.
    ''' </summary>
    Public Function AddOrder(AbonentId As Integer, OrderDate As Date, Amount As Decimal, Description As String, ValidTo As Date, Optional PaymentSystem As String = "") As Integer
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_addorder", True)
        cmd.Parameters("@abonentid").Value = AbonentId
        cmd.Parameters("@orderdate").Value = OrderDate
        cmd.Parameters("@amount").Value = Amount
        cmd.Parameters("@description").Value = Description
        cmd.Parameters("@validto").Value = ValidTo
        cmd.Parameters("@paymentsystem").Value = PaymentSystem
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function AddPayment(abonentId As Integer, recDate As Date, amount As Decimal, description As String, bankAuthority As String, paymentType As Integer) As Integer
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_addpayment", True)
        cmd.Parameters("@abonentid").Value = abonentId
        cmd.Parameters("@recdate").Value = recDate
        cmd.Parameters("@amount").Value = amount
        cmd.Parameters("@description").Value = description
        cmd.Parameters("@bankauthority").Value = bankAuthority
        cmd.Parameters("@paymenttype").Value = paymentType
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function ClearMonth(Optional ByVal NodeID? As Integer = Nothing, Optional ByVal AbonentID? As Integer = Nothing, Optional ByVal FromDate? As Date = Nothing) As Boolean
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_clearmonth", True)
        ' A timeout of 0 means the call waits until the procedure finishes, however long it takes.
        cmd.CommandTimeout = 0
        ' Without FromDate the first day of the current month is sent at midnight: a call on the
        ' 17th sends the 1st of that month.
        cmd.Parameters("@fromdate").Value = If(FromDate, New Date(Date.Now.Year, Date.Now.Month, 1))
        ' NodeID and AbonentID are assigned only when given; otherwise the parameters keep
        ' whatever value NewCommand left on them.
        If NodeID.HasValue Then cmd.Parameters("@nodeid").Value = NodeID
        If AbonentID.HasValue Then cmd.Parameters("@abonentid").Value = AbonentID
        cmd.ExecuteNonQuery()

        ' Always True; a failing procedure surfaces as an exception from ExecuteNonQuery instead.
        Return True
    End Function

    Public Function CommitOrder(OrderId As Integer, PaymentDate As Date, PaymentDescription As String, BankAuthority As String, PaymentType As Integer) As Integer
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_commitorder", True)
        cmd.Parameters("@orderid").Value = OrderId
        cmd.Parameters("@paymentdate").Value = PaymentDate
        cmd.Parameters("@paymentdescription").Value = PaymentDescription
        cmd.Parameters("@bankauthority").Value = BankAuthority
        cmd.Parameters("@paymenttype").Value = PaymentType
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    ''' <summary>
    ''' CBool turns the affected-row count into True for any non-zero value and False for 0.
    ''' </summary>
    Public Function Delete(ID As Long) As Boolean
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_delete", True)
        cmd.Parameters("@id").Value = ID
        Return CBool(cmd.ExecuteNonQuery)
    End Function

    ''' <summary>
    ''' Starts the grouped query and returns at once; the callback gets the command from AsyncState
    ''' and must call EndExecuteReader on it. Any exception while building or starting the command
    ''' is caught and Nothing is returned, so callers must check for Nothing before waiting on the
    ''' result.
    ''' </summary>
    Public Function GetAccountGroupInfo(GroupID As Integer, FromDate As Date, ToDate As Date, Callback As AsyncCallback) As IAsyncResult

        ' The XElement only holds the multi-line SQL text; its Value is read back below as the
        ' command text.
        Dim strSQL As New Xml.Linq.XElement("a")
        ' For each abonent of the department, one branch sums payments and charges between the two
        ' dates and the other computes debt before FromDate; UNION ALL with GROUP BY merges them,
        ' so abonents with no earlier history still get a row with debt 0. EndDebt is Debt minus
        ' MonthPayment plus MonthCharge: debt 100, charge 30, payment 50 gives 80.
        strSQL.Add("
    SELECT AB.ID,AB.FirstDN, AB.AbonentName, AB.FullName, AB.DepartmentName, AB.AbonentPlaneID, AB.DNCount, AB.Description,AB.Information,AB.AuthCode,AB.ConnectDate,AB.DisconnectDate,AB.EMail,AB.AbonentType,
	   AB.ContractID,AB.ContractDate,AB.PrivilegesInfo,AB.PrivilegesDiscount,AB.ZipCode,AB.City,AB.Area,AB.Street,AB.Building,AB.FloorNumber,AB.Flat,AB.House,
	   AccountGroupInfo.Debt,AccountGroupInfo.MonthCharge,AccountGroupInfo.MonthPayment,(AccountGroupInfo.Debt-AccountGroupInfo.MonthPayment+AccountGroupInfo.MonthCharge) As EndDebt
	FROM
		(
		SELECT ID, SUM(MonthPayment) AS MonthPayment,SUM(MonthCharge) AS MonthCharge,SUM(Debt) AS Debt FROM
			(
			SELECT A.ID,ISNULL(SUM(AH.Payment),0) AS MonthPayment,ISNULL(SUM(AH.Charge),0) AS MonthCharge, 0 as Debt
				FROM dbo.ab_mc_abonents as A
					LEFT JOIN (SELECT AbonentID,Payment, Charge FROM dbo.AccountHistory AS AH1 WHERE AH1.RecDate BETWEEN @fromdate AND @todate)AS AH ON A.ID=AH.AbonentID
			WHERE A.DepartmentID=@departmentid
			GROUP BY A.ID
			UNION ALL
				SELECT A.ID,0 AS MonthPayment,0 AS MonthCharge, (ISNULL(SUM(Round(Charge,2))-SUM(Payment),0)) as Debt
					FROM dbo.ab_mc_abonents as A
						LEFT JOIN dbo.AccountHistory AS AH ON A.ID=AH.AbonentID
				WHERE A.DepartmentID=@departmentid AND AH.RecDate < @fromdate
				GROUP BY A.ID
			) AS AI GROUP BY ID
		) AS AccountGroupInfo INNER JOIN ab_mc_abonents AS AB ON AB.ID=AccountGroupInfo.ID
")
        Dim ar As IAsyncResult
        With strSQL
            Try

                Dim l As New List(Of AccountItem)
                Dim tmp = String.Empty
                ' String.Format with no arguments still parses braces, so the SQL text must not
                ' contain { or }.
                Dim cmd As New SqlCommand(String.Format(.Value), Me.cn)
                cmd.Parameters.AddWithValue("@fromdate", FromDate)
                cmd.Parameters.AddWithValue("@todate", ToDate)
                ' GroupID is bound to @departmentid, the department filter in both branches of the
                ' query.
                cmd.Parameters.AddWithValue("@departmentid", GroupID)
                ar = cmd.BeginExecuteReader(Callback, cmd)
            Catch
                ar = Nothing
            End Try
        End With

        Return ar
    End Function

    ''' <summary>
    ''' Returns Nothing when the procedure yields no row; only the first row is mapped.
    ''' </summary>
    Public Function GetAccountSummary(AbonentID As Integer, RecDate As Date) As AbonentAccountSummary
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_getsummary", True)

        cmd.Parameters("@abonentid").Value = AbonentID
        cmd.Parameters("@fromdate").Value = RecDate

        Using dr = cmd.ExecuteReader

            If dr.Read Then
                Dim itm As New AbonentAccountSummary(dr)
                Return itm
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Same procedure and parameters as GetAccountSummary. Unlike GetAccountGroupInfo, exceptions
    ''' while starting propagate to the caller, and the callback must build AbonentAccountSummary
    ''' from the reader itself.
    ''' </summary>
    Public Function GetAccountSummaryAsync(AbonentID As Integer, RecDate As Date, Callback As AsyncCallback) As IAsyncResult

        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_getsummary", True)

        cmd.Parameters("@abonentid").Value = AbonentID
        cmd.Parameters("@fromdate").Value = RecDate

        Return cmd.BeginExecuteReader(Callback, cmd)
    End Function

    ''' <summary>
    ''' Amount is the TOP row count, and rows come newest first, with ID breaking ties on the same
    ''' RecDate. Charges keeps rows with a ServiceID, Payments keeps rows without one, and any other
    ''' ItemType adds no filter. Amount 5 with Payments returns up to the five latest rows whose
    ''' ServiceID is null.
    ''' </summary>
    Public Function GetLastAccountHistory(AbonentID As Integer, Amount As Integer, ItemType As AccountHistoryItemType) As List(Of AccountItem)
        Dim l As New List(Of AccountItem)
        Dim tmp = String.Empty
        Select Case ItemType
            Case AccountHistoryItemType.Charges
                tmp = " AND NOT ServiceID IS NULL"
            Case AccountHistoryItemType.Payments
                tmp = " AND ServiceID IS NULL"
        End Select
        Using dr = New SqlCommand(String.Format("SELECT TOP {0} * FROM viAccountHistory WHERE AbonentID={1} {2} ORDER BY RecDate DESC,ID DESC", Amount, AbonentID, tmp), Me.cn).ExecuteReader
            While dr.Read
                l.Add(New AccountItem(dr))
            End While
        End Using
        Return l
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches; only the first row is read.
    ''' </summary>
    Public Function ItemDetails(id As Integer) As AccountItem
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_itemdetails", True)
        cmd.Parameters("@id").Value = id
        Using dr = cmd.ExecuteReader
            If dr.Read Then
                Dim itm As New AccountItem(dr)
                Return itm
            End If
        End Using
        Return Nothing
    End Function

    Public Function MonthCalls(CurrentAbonentID As Integer, PeriodStart As Date) As List(Of CallsSummaryItem)
        Dim l As New List(Of CallsSummaryItem)
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_monthcalls", True)
        ' No time limit here, while MonthCallsAsync allows 500 seconds.
        cmd.CommandTimeout = 0
        cmd.Parameters("@abonentid").Value = CurrentAbonentID
        cmd.Parameters("@fromdate").Value = PeriodStart
        Using dr = cmd.ExecuteReader
            While dr.Read
                l.Add(New CallsSummaryItem(dr))
            End While
        End Using
        Return l
    End Function

    ''' <summary>
    ''' Starts the same procedure as MonthCalls and returns immediately; the callback receives the
    ''' command as AsyncState and must map the CallsSummaryItem rows itself.
    ''' </summary>
    Public Function MonthCallsAsync(CurrentAbonentID As Integer, PeriodStart As Date, Callback As AsyncCallback) As IAsyncResult
        Dim l As New List(Of CallsSummaryItem)
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_monthcalls", True)
        cmd.CommandTimeout = 500
        cmd.Parameters("@abonentid").Value = CurrentAbonentID
        cmd.Parameters("@fromdate").Value = PeriodStart
        Return cmd.BeginExecuteReader(Callback, cmd)
    End Function

    Public Function MonthList(CurrentAbonentID As Integer, FirstDayOfMonth As Date) As List(Of AccountItem)
        Dim l As New List(Of AccountItem)
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_list", True)
        cmd.Parameters("@abonentid").Value = CurrentAbonentID
        cmd.Parameters("@fromdate").Value = FirstDayOfMonth
        Using dr = cmd.ExecuteReader
            ' The list is built before Using closes the reader, because the Return expression is
            ' evaluated first.
            Return MSSQL.GetList(Of AccountItem)(dr)
        End Using
    End Function

    Public Function GetTaxesList(AccountHistoryId As Integer) As List(Of AccountTaxItem)
        Dim l As New List(Of AccountItem)
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_service_taxeslist", True)
        cmd.Parameters("@accounthistoryid").Value = AccountHistoryId
        Using dr = cmd.ExecuteReader
            ' Rows are mapped to AccountTaxItem while the reader is still open, as in MonthList.
            Return MSSQL.GetList(Of AccountTaxItem)(dr)
        End Using
    End Function

    Public Function MonthState(CurrentAbonentID As Integer, FirstDayOfMonth As Date, Optional ShowActiveServices As Boolean = False) As List(Of AccountSummaryItem)
        Dim l As New List(Of AccountSummaryItem)
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_month", True)
        cmd.Parameters("@abonentid").Value = CurrentAbonentID
        cmd.Parameters("@fromdate").Value = FirstDayOfMonth
        cmd.Parameters("@showactive").Value = ShowActiveServices
        Using dr = cmd.ExecuteReader
            While dr.Read
                l.Add(New AccountSummaryItem(dr))
            End While
        End Using
        Return l
    End Function

    ''' <summary>
    ''' Writes only payment, charge, bank authority, payment type and description, keyed by ID;
    ''' returns True when ExecuteNonQuery reports a non-zero count.
    ''' </summary>
    Public Function Save(itm As AccountItem) As Boolean
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_itemsave", True)

        cmd.Parameters("@id").Value = itm.ID
        cmd.Parameters("@payment").Value = itm.Payment
        cmd.Parameters("@charge").Value = itm.Charge
        cmd.Parameters("@bankauthority").Value = itm.BankAuthority
        cmd.Parameters("@paymenttype").Value = itm.PaymentType
        cmd.Parameters("@description").Value = itm.Description

        Return CBool(cmd.ExecuteNonQuery)
    End Function

    ''' <summary>
    ''' NodeID is assigned as given, including Nothing; returns True once the procedure completes
    ''' without an exception.
    ''' </summary>
    Public Function WriteAllServices(NodeID As Integer?, RecDate As Date) As Boolean
        Dim cmd As SqlCommand
        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_writeallservices", True)
        cmd.CommandTimeout = 0
        cmd.Parameters("@nodeid").Value = NodeID
        cmd.Parameters("@recdate").Value = RecDate
        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function WriteServices(AbonentID As Integer, RecDate As Date) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_writeperiodicalservicesex", True)
        cmd.CommandTimeout = 0

        cmd.Parameters("@abonentid").Value = AbonentID
        cmd.Parameters("@fromdate").Value = RecDate

        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function CleanInvoices(AbonentID As Integer, Year As Integer, Month As Integer) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_clearinvoicesformonth", True)
        cmd.CommandTimeout = 0

        cmd.Parameters("@abonentid").Value = AbonentID
        cmd.Parameters("@yearNumber").Value = Year
        cmd.Parameters("@monthNumber").Value = Month

        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function CleanInvoice(AHID As Integer) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_clearinvoice", True)
        cmd.CommandTimeout = 0

        cmd.Parameters("@Id").Value = AHID

        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function CleanInvoices(AbonentID As Integer, Year As Integer, Month As Integer, AHID As Integer) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(Me.cn, "ab_accounts_clearsameinvoice", True)
        cmd.CommandTimeout = 0

        cmd.Parameters("@abonentid").Value = AbonentID
        cmd.Parameters("@yearNumber").Value = Year
        cmd.Parameters("@monthNumber").Value = Month
        cmd.Parameters("@ahid").Value = AHID

        cmd.ExecuteNonQuery()
        Return True
    End Function

End Class
