Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL

' Jobs of the DAL that run without SQL Server: entity mapping from a data record, the
' controller's guard, the billing fallback, route rules with their resource texts, the
' provider import's error path, and reads that fail; and, against the SQL Server stand-in, the
' parameters that a read sends.
Public Class DalTests

    ''' <summary>
    ''' One row whose every listed column is DBNull unless given in values.
    ''' </summary>
    Private Shared Function Row(columns As IEnumerable(Of String), values As Dictionary(Of String, Object)) As IDataReader
        ' Every column is typed Object, so a value keeps its own type and a cell that is not set
        ' stays DBNull.
        Dim dt As New DataTable()
        ' Value keys are added as columns too, so a test can supply a column that is not in the
        ' list, as the IPNetwork and TelephoneCode rows do.
        For Each c In columns.Concat(values.Keys).Distinct()
            dt.Columns.Add(c, GetType(Object))
        Next
        Dim r = dt.NewRow()
        For Each kv In values
            r(kv.Key) = kv.Value
        Next
        dt.Rows.Add(r)
        Dim reader = dt.CreateDataReader()
        ' The reader is already moved onto its single row, so a constructor can read fields
        ' straight away.
        reader.Read()
        Return reader
    End Function

    <Fact>
    Public Sub Job_maps_enum_columns_and_null_values()
        Dim cols = {"ID", "IsActive", "Name", "Description", "NextDate", "Period", "PeriodEvery", "Action", "FilterName",
                    "FilterText", "ReportName", "FilePath", "Filename", "SeparateAbonents", "AbonentsListSQL", "SendMail",
                    "Email", "Subject", "Status", "LastDate", "LastResult", "ProfileName", "UniqueID", "UploadDocument",
                    "Variables", "DocumentVisibility", "LinkedAbonentId", "IsLastSuccess", "RerunAttempt", "Tasks",
                    "ChainType", "NewsletterText", "AbonentListType", "AbonentsListAlternative"}
        ' Only seven columns get values; all the others are DBNull, which the constructor must map
        ' to Nothing or to defaults.
        Dim job As New Job(Row(cols, New Dictionary(Of String, Object) From {
            {"ID", 7}, {"IsActive", True}, {"Name", "Nightly"}, {"Period", 6}, {"Action", 9}, {"Status", 2}, {"ChainType", 4}}))

        Assert.Equal(7, job.ID)
        Assert.Equal("Nightly", job.ToString())
        ' The integers 6, 9, 2 and 4 arrive as plain values and must come out as the enum members
        ' asserted here.
        Assert.Equal(JobPeriodEnum.EveryMinute, job.Period)
        Assert.Equal(ActionTypeEnum.Newsletter, job.Action)
        Assert.Equal(JobStatusEnum.Queued, job.Status)
        Assert.Equal(ChainTypeEnum.Together, job.ChainType)
        Assert.True(job.IsActive)
        ' NextDate is DBNull in the row, so the nullable date stays Nothing; UniqueID likewise
        ' falls back to Guid.Empty.
        Assert.Null(job.NextDate)
        Assert.Equal(Guid.Empty, job.UniqueID)
    End Sub

    <Fact>
    Public Sub Abonent_row_shaped_as_DN_reads_the_DN_columns()
        Dim cols = {"ID", "DN", "FirstDN", "AbonentID", "FirstName", "SecondName", "LastName", "NodeID", "PBXID", "DepartmentID",
                    "DepartmentName", "BankName", "BankAddressesId", "EMail", "DNDescription", "Description", "DNPlaneID",
                    "AbonentPlaneID", "RestrictionGroup", "Credit", "Debit", "RestrictType", "RestrictStatus", "AuthCode",
                    "Password", "IsPublic", "AbonentType", "FullName", "Code", "PersonalCode", "ContractID", "ContractDate",
                    "Information", "PrivilegesInfo", "BankAccount", "BankMFO", "TaxCode", "DeliveryType", "PrivilegesDiscount",
                    "uid", "FromDate", "ToDate", "ConnectDate", "DisconnectDate", "AccountId", "Gender", "Birthday"}
        ' FirstDN, DepartmentID, Description and the plane IDs get different values in their DN
        ' and abonent columns, so the asserts show which column each constructor reads.
        Dim values As New Dictionary(Of String, Object) From {
            {"ID", 3}, {"DN", "101"}, {"FirstDN", "999"}, {"PBXID", 4}, {"DepartmentID", 9},
            {"DNDescription", "desk"}, {"Description", "person"}, {"DNPlaneID", 5}, {"AbonentPlaneID", 6},
            {"LastName", "Smith"}, {"SecondName", "J"}}

        ' With the second argument True, FirstDN comes from DN, Description from DNDescription and
        ' AbonentPlaneID from DNPlaneID, while DepartmentID is 1 rather than the row's 9.
        Dim dnRow As New Abonent(Row(cols, values), True)
        Assert.Equal("101", dnRow.FirstDN)
        Assert.Equal(1, dnRow.DepartmentID)
        Assert.Equal(4, dnRow.PBXID)
        Assert.Equal("desk", dnRow.Description)
        Assert.Equal(5, dnRow.AbonentPlaneID)

        ' Without the flag the same row is read by its abonent columns.
        Dim plain As New Abonent(Row(cols, values))
        Assert.Equal("999", plain.FirstDN)
        Assert.Equal(9, plain.DepartmentID)
        Assert.Equal("person", plain.Description)
        Assert.Equal(6, plain.AbonentPlaneID)
    End Sub

    <Fact>
    Public Sub TarifModifier_reads_its_columns_from_any_data_record()
        ' MinimumCost is listed but left DBNull, and must come back as zero.
        Dim m As New TarifModifier(Row({"ID", "TarifID", "DayType", "TimeFrom", "TimeTo", "Tarif", "MinimumCost"},
            New Dictionary(Of String, Object) From {{"ID", 1}, {"TarifID", 2}, {"DayType", CInt(EnumDateType.Saturday)},
                                                   {"TimeFrom", 8}, {"TimeTo", 18}, {"Tarif", 0.25D}}))
        Assert.Equal(2, m.TarifID)
        Assert.Equal(CInt(EnumDateType.Saturday), m.DayType)
        Assert.Equal(8, m.TimeFrom)
        Assert.Equal(18, m.TimeTo)
        Assert.Equal(0.25D, m.Tarif)
        Assert.Equal(0D, m.MinimumCost)
    End Sub

    <Fact>
    Public Sub TarifSettingMulti_keeps_a_fractional_minimum_cost()
        ' As TarifSetting does: half a currency unit stays half a unit.
        Dim setting As New TarifSettingMulti With {.MinimumCost = 0.5D}
        ' The decimal must not be rounded to a whole unit on the way in or out.
        Assert.Equal(0.5, CDbl(setting.MinimumCost))
    End Sub

    <Fact>
    Public Sub GlobalNotification_reads_Resolved_from_its_own_column()
        Dim cols = {"ID", "Type", "Data", "Resolved"}
        ' The two rows have different types and different Resolved values, so Resolved must come
        ' from its column and not from the type.
        Dim watchdog As New GlobalNotification(Row(cols, New Dictionary(Of String, Object) From {
            {"ID", 1}, {"Type", CByte(GlobalNotificationType.Watchdog)}, {"Resolved", True}}))
        Dim holiday As New GlobalNotification(Row(cols, New Dictionary(Of String, Object) From {
            {"ID", 2}, {"Type", CByte(GlobalNotificationType.Holiday)}, {"Resolved", False}}))
        Assert.True(watchdog.Resolved)
        Assert.False(holiday.Resolved)
    End Sub

    <Fact>
    Public Sub EntityController_delete_of_unsaved_id_reports_false_without_database()
        ' No connection: an ID of zero or below must not reach the database.
        Dim c As New EntityController(Of TarifModifier)("tarifmodifier", Nothing)
        ' Both the ID overload and the entity overload are checked; the controller has no
        ' connection, so reaching the database would throw instead of returning False.
        Assert.False(c.Delete(0))
        Assert.False(c.Delete(New TarifModifier With {.ID = -1}))
    End Sub

    <Fact>
    Public Sub BillingEngine_GetTarif_falls_back_when_nothing_can_be_read()
        ' The connection is never opened, so every read inside GetTarif fails.
        Dim engine = BillingEngine.Instance(New SqlConnection())
        ' Covers both a Nothing connection and a filled one, and each must get the same fallback
        ' tarif of RoundTo 1, CurrencyID 0 and Tarif 0.
        For Each connection In {Nothing, New TelephonyConnection With {.PbxId = 1, .AuthCode = "9", .StartTime = Date.Now}}
            Dim t = engine.GetTarif(connection)
            Assert.Equal(1S, t.RoundTo)
            Assert.Equal(0, t.CurrencyID)
            Assert.Equal(0D, t.Tarif)
        Next
    End Sub

    <Fact>
    Public Sub Route_kinds_give_template_and_resource_texts()
        Dim trunk As New Route With {.fd = 5, .Trunk = 12}
        ' The template is "L", then the route as three digits, then the trunk as three digits: 5
        ' and 12 give "L005012", and GetRoute and GetTrunk parse those digits back.
        Assert.Equal("L005012", trunk.ItemTemplate)
        Assert.Equal("Trunk 12", trunk.ItemName)
        Assert.Equal(5, Route.GetRoute(trunk.ItemTemplate))
        Assert.Equal(12, Route.GetTrunk(trunk.ItemTemplate))

        Dim plainRoute As New Route With {.fd = 5, .Trunk = -1}
        ' A trunk of -1 stands for the whole route, so the trunk digits become the SQL wildcard
        ' "%".
        Assert.Equal("L005%", plainRoute.ItemTemplate)
        Assert.Equal("Route 5", plainRoute.ItemName)

        ' An fd of -2 selects a gateway, whose template is "G" followed by the gateway text.
        Dim gateway As New Route With {.fd = -2, .Gateway = "7"}
        Assert.Equal("G7", gateway.ItemTemplate)
        Assert.Equal("Gateway 7", gateway.ItemName)
        Assert.Equal(Route.RouteTypeEnum.Gateway, gateway.ItemType)

        ' An fd of -1 covers every route: Trunk and Gateway are ignored, and the template matches
        ' all "L" entries.
        Dim all As New Route With {.fd = -1, .Trunk = 3, .Gateway = "7"}
        Assert.Equal("L%", all.ItemTemplate)
        Assert.Equal("All Routes", all.ItemTypeDescription)

        ' GetRoute accepts only an "L" template, so a gateway template throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() Route.GetRoute("G7"))
    End Sub

    <Fact>
    Public Sub ProvidersManager_import_reports_finished_even_when_it_fails()
        Dim statuses As New List(Of ImportStatus)
        Dim errors As New List(Of Exception)
        Dim pm As New ProvidersManager()
        ' Both events are collected so the asserts can tell which ones Import raised.
        AddHandler pm.ImportStatusChanged, Sub(s, e) statuses.Add(e.Status)
        AddHandler pm.ImportError, Sub(s, e) errors.Add(e.Exception)

        ' No provider table and a closed connection: the rollback in the Catch throws out of
        ' Import, ImportError is not raised, and Finished is still reported.
        Assert.ThrowsAny(Of InvalidOperationException)(Function() pm.Import(New SqlConnection(), New DataSet()))
        ' Finished is the only status raised, even though Import ends by throwing.
        Assert.Equal({ImportStatus.Finished}, statuses)
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub IPNetwork_and_TelephoneCode_rows_keep_their_bounds()
        ' The IPFrom and IPTo columns exist only through the values dictionary, and must be read
        ' back as unchanged 64-bit values.
        Dim net As New IPNetwork(Row({"ID", "Network", "Mask", "Description", "ProviderID", "CategoryID", "TarifID"},
            New Dictionary(Of String, Object) From {{"IPFrom", 167772160L}, {"IPTo", 167772415L}}))
        Assert.Equal(167772160L, net.IPFrom)
        Assert.Equal(167772415L, net.IPTo)

        ' NULL dates keep the open bounds of a new code.
        Dim code As New TelephoneCode(Row({"ID", "Code", "Description", "ProviderID", "ParentID", "CallType", "ParentName",
                                           "ChildCount", "Latitude", "Longitude", "ExtendedInfo", "FromDate", "ToDate",
                                           "TelephoneGuid", "TarifID"},
            New Dictionary(Of String, Object) From {{"CategoryID", 1}}))
        Assert.Equal(Abonents.MinConnectDate, code.FromDate)
        Assert.Equal(Abonents.MaxDisconnectDate, code.ToDate)
    End Sub

    <Fact>
    Public Sub Reads_that_fail_pass_the_error_on()
        ' A closed connection makes every read fail; the caller must get the error, not an
        ' empty list or Nothing.
        Dim cn As New SqlConnection()
        ' All these reads share one connection that is never opened.
        Dim notifications As New GlobalNotifications(cn)
        Assert.ThrowsAny(Of InvalidOperationException)(Function() notifications.Load())
        Assert.ThrowsAny(Of InvalidOperationException)(Function() notifications.Details(1))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() notifications.FirstUnresolved(GlobalNotificationType.Watchdog))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() notifications.AllUnresolved(GlobalNotificationType.Watchdog))
        ' The same rule is checked for Nodes, Properties and Telephones reads.
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Nodes.Instance(cn).Details(1))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Properties.List(cn))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Telephones.Instance(cn).GetCountryList(1))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Telephones.Instance(cn).GetRegionList(1, "7"))
    End Sub

    <Fact>
    Public Sub Address_add_that_fails_passes_the_error_on()
        ' Nothing is stored, so the caller must not go on as if the address were saved.
        Assert.ThrowsAny(Of InvalidOperationException)(Sub() Addresses.Instance(New SqlConnection()).AddAbonentAddress(1, New Address With {.Name = "AD"}))
    End Sub

    ''' <summary>
    ''' Adapts a delegate to IObserver, so DiagnosticListener subscriptions can be made with
    ''' lambdas; errors and completion are ignored.
    ''' </summary>
    Private NotInheritable Class Observer(Of T)
        Implements IObserver(Of T)
        Private ReadOnly handler As Action(Of T)
        Sub New(handler As Action(Of T))
            Me.handler = handler
        End Sub
        Public Sub OnNext(value As T) Implements IObserver(Of T).OnNext
            handler(value)
        End Sub
        Public Sub OnError(e As Exception) Implements IObserver(Of T).OnError
        End Sub
        Public Sub OnCompleted() Implements IObserver(Of T).OnCompleted
        End Sub
    End Class

    <Fact>
    Public Sub DepartmentCredits_of_an_abonent_are_those_of_its_department()
        ' The parameters of each command that SqlClient sends.
        Dim sent As New List(Of String)
        Dim subscriptions As New List(Of IDisposable)
        ' AllListeners reports every DiagnosticListener that exists or is created later, and only
        ' the SqlClient one is subscribed to.
        subscriptions.Add(DiagnosticListener.AllListeners.Subscribe(New Observer(Of DiagnosticListener)(
            Sub(l)
                If l.Name <> "SqlClientDiagnosticListener" Then Return
                subscriptions.Add(l.Subscribe(New Observer(Of KeyValuePair(Of String, Object))(
                    Sub(e)
                        ' WriteCommandBefore is raised before each command is sent; its payload
                        ' type is not public, so Command is read by reflection.
                        If e.Key <> "Microsoft.Data.SqlClient.WriteCommandBefore" Then Return
                        Dim cmd = CType(e.Value.GetType().GetProperty("Command").GetValue(e.Value), SqlCommand)
                        ' Events can arrive on other threads, so writes to the list are locked.
                        SyncLock sent
                            ' Each parameter is recorded as "command text name=value", the form
                            ' the final assert searches for.
                            sent.AddRange(cmd.Parameters.Cast(Of SqlParameter)().Select(Function(p) $"{cmd.CommandText} {p.ParameterName}={p.Value}"))
                        End SyncLock
                    End Sub)))
            End Sub)))
        Try
            Using server As New SqlServerStandIn(), cn As New SqlConnection(server.ConnectionString)
                cn.Open()
                ' The abonent has ID 3 and department 9, and the list that comes back must be
                ' empty.
                Assert.Empty(DepartmentCredits.Instance(cn).Load(New Abonent With {.ID = 3, .DepartmentID = 9}))
            End Using
        Finally
            ' The subscriptions are disposed even when the test fails, so commands from later
            ' tests are not recorded.
            subscriptions.ForEach(Sub(s) s.Dispose())
        End Try
        ' The procedure must be called with @departmentid=9, taken from DepartmentID and not from
        ' the abonent's ID 3.
        Assert.Contains("ab_mc_departmentcreditdetails @departmentid=9", sent)
    End Sub

    <Fact>
    Public Sub IsNumeric_accepts_plain_digits_only()
        ' Leading zeros pass; a decimal point, a sign or a dotted address fails.
        Assert.True("0123".IsNumeric())
        Assert.False("1.5".IsNumeric())
        Assert.False("-1".IsNumeric())
        Assert.False("10.0.0.1".IsNumeric())
    End Sub

End Class
