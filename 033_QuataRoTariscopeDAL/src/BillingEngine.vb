' Resolves billing data for calls over one shared SQL connection: it finds the abonent that owns a
' directory number at a given moment, classifies a call through a stored procedure that writes ids
' back into in/out parameters, and looks up the tariff that applies. GetAbonent and
' GetActualizeInfo run stored procedures and read their results from output parameters. The first
' GetTarif runs a resource query, while the second walks PBX routes to a provider's dated tariff
' settings. The dialing-code properties are instance state read only by GetActualizeInfo, so set
' them before classifying calls. Both GetTarif overloads fall back to a setting with RoundTo 1 and
' CurrencyID 0 when nothing is found.
Imports QuataRo.Tariscope
Imports QuataRo.Tariscope.Common
Imports Microsoft.Data.SqlClient
Imports System.Linq

Public Class BillingEngine

    ''' <summary>
    ''' Every method shares this connection, and nothing here opens, closes or disposes it; the
    ''' command built in GetTarif by zone needs it open to execute.
    ''' </summary>
    Private ReadOnly cn As SqlConnection

    ''' <summary>
    ''' These dialing-plan values go unchanged to ab_engine_actualizecall; the international and
    ''' long-distance codes default to "0" and the country and regional codes to empty.
    ''' </summary>
    Public Property CountryCode As String = String.Empty
    Public Property InternationalCode As String = "0"
    Public Property LongDistanceCode As String = "0"
    Public Property RegionalCode As String = String.Empty

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Builds a fresh engine on each call with nothing cached, so properties set on one instance
    ''' don't carry over to the next.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As BillingEngine
        Return New BillingEngine(cn)
    End Function

    ''' <summary>
    ''' Returns Nothing when the procedure reports abonent id 0 or a null id. Errors from the
    ''' procedure propagate to the caller.
    ''' </summary>
    Public Function GetAbonent(dn As String, callDateTime As DateTime, pbxId As Integer) As DAL.Abonent
        ' Parameters are then addressed by name, so the command from NewCommand must already list
        ' every parameter of the procedure.
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "[ab_engine_getabonent]", True)
        cmd.Parameters("@pbxid").Value = pbxId
        cmd.Parameters("@dn").Value = dn
        cmd.Parameters("@auxid").Value = String.Empty
        cmd.Parameters("@calldatetime").Value = callDateTime
        ' Both id parameters start at 0, but only @abonentid is read back after execution.
        cmd.Parameters("@abonentid").Value = 0
        cmd.Parameters("@abonentplaneid").Value = 0
        Dim AbonentId As Integer
        cmd.ExecuteNonQuery()
        Try
            ' This is a late-bound conversion of the output value; DBNull cannot convert to
            ' Integer, so a null id lands in the Catch and becomes 0.
            AbonentId = cmd.Parameters("@abonentid").Value
        Catch ex As Exception
            AbonentId = 0
        End Try
        ' A nonzero id loads the full abonent details through Abonents, while zero means no owner
        ' and Nothing is returned.
        If AbonentId <> 0 Then
            Return Abonents.Instance(cn).Details(AbonentId)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Classifies one call through ab_engine_actualizecall and returns the ids the procedure writes
    ''' back. Procedure errors propagate to the caller.
    ''' </summary>
    Public Function GetActualizeInfo(direction As CallDirection,
                                     dn As String,
                                     otherParty As String,
                                     gatewayIdentifier As String,
                                     startDate As DateTime,
                                     pbxID As Integer,
                                     Optional authCode As String = "") As CallActualizeInfo
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "[ab_engine_actualizecall]", True)
        cmd.Parameters("@pbxid").Value = pbxID
        cmd.Parameters("@rectype").Value = RecordTypeEnum.Regular
        ' Incoming calls send dn as originator and the gateway as terminator; outgoing calls swap
        ' the two.
        If direction = CallDirection.Incoming Then
            cmd.Parameters("@originator").Value = dn
            cmd.Parameters("@terminator").Value = gatewayIdentifier
        Else
            cmd.Parameters("@originator").Value = gatewayIdentifier
            cmd.Parameters("@terminator").Value = dn
        End If
        cmd.Parameters("@origauxid").Value = String.Empty
        cmd.Parameters("@authcode").Value = authCode
        cmd.Parameters("@termauxid").Value = String.Empty
        cmd.Parameters("@calldatetime").Value = startDate
        ' A nominal one-second duration is passed, since only the classification outputs are read
        ' afterwards.
        cmd.Parameters("@durationseconds").Value = 1
        cmd.Parameters("@longdistancecode").Value = LongDistanceCode
        cmd.Parameters("@internationalcode").Value = InternationalCode
        cmd.Parameters("@countrycode").Value = CountryCode
        cmd.Parameters("@regionalcode").Value = RegionalCode
        cmd.Parameters("@completetoe164").Value = False
        cmd.Parameters("@minprefixlength").Value = 0
        cmd.Parameters("@maxprefixlength").Value = 10
        cmd.Parameters("@completetoe164").Value = False
        ' On incoming calls the other party's number goes to @dialnumber, and on outgoing calls it
        ' goes to @clid; the unused slot gets an empty string.
        If direction = CallDirection.Incoming Then
            cmd.Parameters("@dialnumber").Value = otherParty
            cmd.Parameters("@clid").Value = String.Empty
        Else
            cmd.Parameters("@dialnumber").Value = String.Empty
            cmd.Parameters("@clid").Value = otherParty
        End If
        cmd.Parameters("@accesscode").Value = String.Empty
        ' These in/out parameters are seeded with 0 so that untouched outputs read back as 0.
        cmd.Parameters("@calltype").Value = 0
        cmd.Parameters("@fromabonentid").Value = 0
        cmd.Parameters("@toabonentid").Value = 0
        cmd.Parameters("@fromabonentplaneid").Value = 0
        cmd.Parameters("@toabonentplaneid").Value = 0
        cmd.Parameters("@fromtelephoneid").Value = 0
        cmd.Parameters("@fromzoneid").Value = 0
        cmd.Parameters("@totelephoneid").Value = 0
        cmd.Parameters("@tozoneid").Value = 0
        cmd.Parameters("@categoryid").Value = 0
        cmd.ExecuteNonQuery()
        ' Each id passes through ValidateDbValue, so a DBNull output becomes 0, while CallType is
        ' assigned directly from the parameter value.
        Return New CallActualizeInfo With {
            .CallDirection = direction,
            .CallType = cmd.Parameters("@calltype").Value,
            .FromAbonentID = ValidateDbValue(cmd.Parameters("@fromabonentid").Value, 0),
            .FromAbonentPlaneID = ValidateDbValue(cmd.Parameters("@fromabonentplaneid").Value, 0),
            .ToAbonentID = ValidateDbValue(cmd.Parameters("@toabonentid").Value, 0),
            .ToAbonentPlaneID = ValidateDbValue(cmd.Parameters("@toabonentplaneid").Value, 0),
            .FromTelephoneID = ValidateDbValue(cmd.Parameters("@fromtelephoneid").Value, 0),
            .FromZoneID = ValidateDbValue(cmd.Parameters("@fromzoneid").Value, 0),
            .ToTelephoneID = ValidateDbValue(cmd.Parameters("@totelephoneid").Value, 0),
            .ToZoneID = ValidateDbValue(cmd.Parameters("@tozoneid").Value, 0),
            .CategoryID = ValidateDbValue(cmd.Parameters("@categoryid").Value, 0)
        }
    End Function

    Public Function GetTarif(zoneId As Integer, abonentPlaneId As Integer, callDateTime As DateTime) As TarifSetting
        ' The SQL text comes from the project resources, and the call hour is passed separately,
        ' for example 14 for a call at 14:35.
        Dim query As String = My.Resources.Query_GetTarif
        Dim cmd As New SqlCommand(query, cn)
        cmd.Parameters.AddWithValue("@calldatetime", callDateTime)
        cmd.Parameters.AddWithValue("@abonentplaneid", abonentPlaneId)
        cmd.Parameters.AddWithValue("@zoneid", zoneId)
        cmd.Parameters.AddWithValue("@tmptimehour", callDateTime.Hour)
        Using reader As SqlDataReader = cmd.ExecuteReader()
            ' Only the first row is used, and any further rows are ignored.
            If reader.Read() Then
                Return New TarifSetting With {
                    .Tarif = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(reader, "tmpTarif"),
                    .RoundTo = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(reader, "tmpRoundTo"),
                    .FreeSeconds = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(reader, "tmpFreeSeconds"),
                    .SubstractSeconds = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(reader, "tmpSubstractSeconds"),
                    .CurrencyID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(reader, "tmpCurrencyId")
                    }
            End If
        End Using
        ' When no row matches, the result has RoundTo 1, CurrencyID 0 and default values for the
        ' other fields.
        Return New TarifSetting With {.RoundTo = 1, .CurrencyID = 0}
    End Function

    Public Function GetTarif(connection As TelephonyConnection) As TarifSetting
        Try
            ' A missing connection gets the same default setting as a failed lookup.
            If connection Is Nothing Then
                Return New TarifSetting With {.RoundTo = 1, .CurrencyID = 0}
            End If
            Dim routeList As List(Of Route) = (New Routes(cn)).Load(connection.PbxId)
            Dim _curroute As Route = Nothing
            Dim incomeProviderID As Integer
            Dim outgoProviderID As Integer
            ' The loop doesn't stop on a match, so the last matching route in list order wins.
            ' With access codes 8 then 81 and auth code 8101, route 81 is chosen; with 81 listed
            ' first, route 8 is chosen.
            For Each r As Route In routeList
                If Not String.IsNullOrEmpty(r.AccessCode) AndAlso connection.AuthCode.StartsWith(r.AccessCode) Then
                    _curroute = r
                    Logger.Debug("Current route: " & r.AccessCode)
                End If
            Next
            If _curroute IsNot Nothing Then
                Dim StartTime As DateTime = connection.StartTime
                Logger.Debug("Start time: " & StartTime.ToShortTimeString)
                ' Details is fetched twice for the same provider; only the outgoing provider id
                ' selects tariff settings, and the incoming one is only logged.
                incomeProviderID = (New DAL.CallProviders(cn)).Details(_curroute.CallProviderID).IncomingProviderID
                outgoProviderID = (New DAL.CallProviders(cn)).Details(_curroute.CallProviderID).OutgoingProviderID
                Logger.Debug("Incoming Provider ID: " & incomeProviderID.ToString)
                Logger.Debug("Outgoing Provider ID: " & outgoProviderID.ToString)
                ' Keeps the outgoing provider's settings recorded strictly before the call start;
                ' a setting without RecDate throws on Value and ends in the Catch.
                Dim validSettings = From tr As TarifSetting In (New TarifSettings(cn)).Load(outgoProviderID)
                                    Where tr.RecDate.Value < StartTime
                If validSettings IsNot Nothing Then
                    ' The most recent qualifying setting wins; when none qualify, First throws and
                    ' the Catch leads to the default return.
                    Dim actualTarif As TarifSetting = validSettings.OrderByDescending(Function(x) x.RecDate).First
                    Logger.Debug("TarifSettings.Tarif: " & actualTarif.Tarif.ToString)
                    Logger.Debug("TarifSettings.PlaneID: " & actualTarif.PlaneID.ToString)
                    Return actualTarif
                End If
            End If
        Catch ex As Exception
            ' Any failure in the lookup, including a null AuthCode, is written to the console and
            ' the debug log, and then the default setting is returned.
            Console.WriteLine(ex.Message)
            Logger.Debug(ex.Message)
        End Try
        Return New TarifSetting With {.RoundTo = 1, .CurrencyID = 0}
    End Function

    ''' <summary>
    ''' Returns defaultValue when value is DBNull, otherwise value converted to T by late binding.
    ''' </summary>
    Private Shared Function ValidateDbValue(Of T)(ByVal value As Object, ByVal defaultValue As T) As T
        ' Only DBNull is replaced by the default; any other value is converted to T by late
        ' binding, and a value that cannot convert throws.
        If value Is DBNull.Value Then
            Return defaultValue
        Else
            Return value
        End If
    End Function
End Class
