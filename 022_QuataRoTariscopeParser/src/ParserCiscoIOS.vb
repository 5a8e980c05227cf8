' Reads Cisco IOS VoIP call detail rows from a text stream and sends each row, by its content, to
' a comma-separated file-accounting path or to one of two syslog paths. The file-accounting path
' groups legs into CiscoIosCallData objects held in an in-memory list of active calls and
' processes each call once it is finished. The syslog paths keep call legs and feature records in
' a SyslogBufferManager keyed by connection id and write a call record once it is finished.
' OnEquipmentChanged must run before any row is parsed, because it creates these buffers, reads
' the format and numbering plan, and builds the insert command.
Imports System.IO
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.shared.Csv
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.ModuleIntegration

Imports QuataRo.Tariscope.Common

Public Class ParserCiscoIOS
    Inherits ParserTextStream

    ''' <summary>
    ''' Used in the schema query, in the generated INSERT statement and as the reply to
    ''' GETDETAILSTABLENAME.
    ''' </summary>
    Const DETAILSTABLENAME As String = "CallsIOS"
    Const PBX_NAME As String = "Cisco IOS VoIP"
    Friend _cdrFormat As CiscoIOSConfiguration
    Private _syslogBufferManager As SyslogBufferManager
    ''' <summary>
    ''' Calls that are still waiting for legs, in the order they were created; the list is reset on
    ''' equipment change and on a detected device reset.
    ''' </summary>
    Private _activeCalls As List(Of CiscoIosCallData)
    ''' <summary>
    ''' The last call id and setup time seen on the file-accounting path; HandleDeviceReset compares
    ''' them to spot a restarted call counter.
    ''' </summary>
    Private _lastCallId As Integer
    Private _lastCallIdDate As DateTime
    ''' <summary>
    ''' Writable columns of the details table in schema order; ParseRowFileAccounting uses an index
    ''' in this list as a field position in the CSV row, so the two orders are expected to match.
    ''' </summary>
    Private _extendedFieldNames As List(Of String)
    Private _extendedInsertDbCommand As SqlCommand
    Sub New()
        MyBase.New()
    End Sub

    Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case _
                PbxParserFeature.CostPerEquation,
                PbxParserFeature.RequireNumberingPlan,
                PbxParserFeature.ReverseEntries,
                PbxParserFeature.IpAddress
                Return True
            Case PbxParserFeature.RawDataJson
                Return True
            Case PbxParserFeature.SmdrField
                Return True
            Case PbxParserFeature.MultiVersion
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds all per-equipment state: the active call list, the syslog buffer, the format, the
    ''' numbering plan and the insert command. The object passed to ReadCdrFormat carries the
    ''' starting values shown.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        _activeCalls = New List(Of CiscoIosCallData)()
        ' The dump file name contains the equipment id, so each equipment gets its own buffer
        ' file.
        _syslogBufferManager =
            New SyslogBufferManager($"{TariscopeCommonPath.GetTariscopeCommonFolder()}\_Dump",
                                    "pbx" & _equipmentId & "_unproccessed_data.cdr")

        _cdrFormat = ReadCdrFormat(Of CiscoIOSConfiguration)(New CiscoIOSConfiguration With {
            .ExtendedLog = False,
            .UseDnPlanes = True,
            .IgnoreZone = False,
            .UseCollectedCdn = False
        })

        ReadNumberingPlan()

        ' compose extended log sql command

        Using conn As SqlConnection = GetNewConnection(ConnectionString)
            ' FMTONLY ON makes SQL Server return only column metadata, so the schema is read
            ' without fetching any rows.
            Dim shcmd As SqlCommand = New SqlCommand($"SET FMTONLY ON; SELECT * FROM {DETAILSTABLENAME};SET FMTONLY OFF", conn)
            Dim fieldNamesString As StringBuilder = New StringBuilder()
            Dim insertParametersString As StringBuilder = New StringBuilder()
            _extendedFieldNames = New List(Of String)()
            _extendedInsertDbCommand = New SqlCommand

            Using reader As SqlDataReader = shcmd.ExecuteReader
                Dim schemaTable As DataTable = reader.GetSchemaTable()
                For Each row As DataRow In schemaTable.Rows
                    ' Read-only columns, such as identity or computed ones, are left out because
                    ' an INSERT cannot set them.
                    If Not CBool(row("IsReadOnly")) Then
                        Dim columnName As String = row("ColumnName")
                        _extendedFieldNames.Add(columnName)
                        fieldNamesString.Append(columnName & ",")
                        insertParametersString.Append("@" & columnName & ",")
                        ' Each parameter starts as an empty string and is filled later when a call
                        ' is processed with this command.
                        _extendedInsertDbCommand.Parameters.AddWithValue("@" & columnName, String.Empty)
                    End If
                Next
                ' Removes the trailing comma left by the loop above.
                fieldNamesString.Length -= 1
                insertParametersString.Length -= 1
            End Using

            ' For writable columns a and b, this gives INSERT INTO CallsIOS(a,b) VALUES(@a,@b).
            _extendedInsertDbCommand.CommandText =
                $"INSERT INTO {DETAILSTABLENAME}({fieldNamesString.ToString}) VALUES({insertParametersString.ToString})"
        End Using
    End Sub

    Public Overrides Function CustomCommand(parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Cisco CallManager Express, IOS VoIP, CME"
            Case "PREFERREDSOURCE"
                Return "FTP Server"
            Case "GETDETAILSTABLENAME"
                Return DETAILSTABLENAME
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    ''' <summary>
    ''' Clears the syslog buffer before base shutdown, then disposes the insert command if one was
    ''' built.
    ''' </summary>
    Public Overrides Sub Close()
        _syslogBufferManager.Clear()
        MyBase.Close()
        If Not _extendedInsertDbCommand Is Nothing Then _extendedInsertDbCommand.Dispose()
    End Sub

    ''' <summary>
    ''' When NoFeatureRecords is set, only call-history syslog rows are handled and every other row
    ''' is dropped. Otherwise feature rows go to their own handler, and every row that is neither
    ''' kind is treated as file accounting.
    ''' </summary>
    Protected Overrides Sub ParseRow(row As String)
        If row.IsNullOrWhitespace Then Return

        If _cdrFormat.NoFeatureRecords Then

            If row.IndexOf("%VOIPAAA-5-VOIP_CALL_HISTORY:", StringComparison.Ordinal) >= 0 Then
                ParseRowSyslogNoFeature(row)
            End If

        Else

            If row.IndexOf("%VOIPAAA-5-VOIP_CALL_HISTORY:", StringComparison.Ordinal) >= 0 Then
                ParseRowSyslog(row)
            ElseIf row.IndexOf(" %VOIPAAA-5-VOIP_FEAT_HISTORY:", StringComparison.Ordinal) >= 0 Then
                ParseRowSyslogFeature(row)
            Else
                ParseRowFileAccounting(row)
            End If

        End If
    End Sub

    Friend Function IsInDNPlane(DN As String) As Boolean
        Return IsInDNPlane(DN, EquipmentNumberingPlan)
    End Function

    ''' <summary>
    ''' "0" always counts as in the plan. Any DN that CDec cannot convert is caught and returns
    ''' False. For example, "1050" with a range of 1000–1999 returns True.
    ''' </summary>
    Friend Shared Function IsInDNPlane(DN As String, ActiveDnPlanes As List(Of DNRange)) As Boolean
        If DN.IsNullOrEmpty Then Return False
        If DN = "0" Then Return True
        Try
            Dim dec As Decimal = CDec(DN)
            Return ActiveDnPlanes.Any(Function(itm) dec >= itm.FromDN AndAlso dec <= itm.ToDN)
        Catch
        End Try
        Return False
    End Function

    Friend Sub SaveCall(callItem As CallItem)
        DatabaseWriter.Save(callItem, Nothing)
    End Sub


#Region "Legacy file accounting parsing logic"

    ''' <summary>
    ''' The first leg only seeds the state. A reset is assumed when a leg has a later setup time but
    ''' a smaller call id below 50. For example, last id 4200 at 10:00 followed by id 3 at 10:05
    ''' drops all active calls. The state is then always updated to the current leg.
    ''' </summary>
    Private Sub HandleDeviceReset(CurrentLeg As CiscoIosCallLeg)
        Dim legCallId As Integer = CurrentLeg.GetCallID()
        Dim legSetupTime As DateTime = CiscoIosGeneric.ConvertDateTime(CurrentLeg.GetW(CiscoIos.CallLegField.SetupTime), True)

        If _lastCallId = 0 Then
            _lastCallId = legCallId
            _lastCallIdDate = legSetupTime
        End If

        If legSetupTime > _lastCallIdDate AndAlso legCallId < _lastCallId AndAlso legCallId < 50 Then
            _activeCalls = New List(Of CiscoIosCallData)()
            Logger.Debug("Device CDR reset")
        End If

        _lastCallId = legCallId
        _lastCallIdDate = legSetupTime
    End Sub

    Private Sub ParseRowFileAccounting(CallString As String)

        Logger.Debug(Function() $"Active calls: {_activeCalls.Count}, Row: {CallString}")

        Dim values() As String = MyExtensions.CsvSplit(CallString, ","c)

        ' Rows with fewer than 70 fields are ignored.
        If values.Count < 70 Then Return
        If values.GetValue(_extendedFieldNames.IndexOf("feature_id_field7")).Equals("0 0 0 0") AndAlso values.GetValue(_extendedFieldNames.IndexOf("h323_call_origin")).Equals("originate") Then Return 'added to skip originate calls with no feature id 

        Dim currentleg As CiscoIosCallLeg

        ' Rows that CiscoIosCallLeg.Create cannot build are dropped without logging.
        Try
            currentleg = CiscoIosCallLeg.Create(values, _cdrFormat)
        Catch
            Return
        End Try

        ' Only rows with a numeric first field and a non-zero four-part value in field 4 are
        ' processed; all other rows are silently ignored.
        If values(0).IsNumeric() AndAlso values(4).IsLike("* * * *") AndAlso values(4) <> "0 0 0 0" Then
            HandleDeviceReset(currentleg)

            ' The leg is added to the first matching call only, because both branches return,
            ' whether or not that call is now finished.
            For Each chiamata As CiscoIosCallData In
                _activeCalls.Where(Function(x) x.IsInThisCall(currentleg)).ToList()

                Logger.Debug(Function() $"Leg is a part of known call: {chiamata}")

                chiamata.AddLeg(currentleg)

                If Not chiamata.IsFinished() Then Return

                Logger.Debug(Function() $"Now call is finished: {chiamata}, ConfIds: {chiamata.ConfIDs.Count}, Total legs: {chiamata.Legs.Count}")

                ' A finished call is written through the shared insert command and the numbering
                ' plan, then taken off the active list.
                chiamata.Process(DatabaseWriter, _extendedInsertDbCommand, EquipmentNumberingPlan, _cdrFormat.IgnoreZone)
                _activeCalls.Remove(chiamata)

                Logger.Debug("Call parsed and removed from buffer.")
                Return
            Next

            ' An answer leg whose connect and disconnect times are equal and that sent no packets
            ' is skipped rather than starting a new call.
            If currentleg.GetW(CiscoIos.CallLegField.ConnectTime) = currentleg.GetW(CiscoIos.CallLegField.DisconnectTime) AndAlso
                 currentleg.GetDirection = CiscoIos.LegDirectionEnum.LegAnswer AndAlso
                 currentleg.GetInt(CiscoIos.CallLegField.PacketsOut) = 0 Then

                Logger.Debug("Skip row as it contains empty answer leg.")
                Return
            End If

            ' An originate leg with zero duration and no terminator is likewise skipped.
            If currentleg.GetSessionDuration = 0 AndAlso
                 currentleg.GetTerminator() = String.Empty AndAlso
                currentleg.GetDirection = CiscoIos.LegDirectionEnum.LegOriginate Then

                Logger.Debug("Skip row as it contains empty originate leg.")
                Return
            End If

            Dim chiamata2 As CiscoIosCallData = New CiscoIosCallData(_cdrFormat, _equipmentId)
            chiamata2.AddLeg(currentleg)
            _activeCalls.Add(chiamata2)

            ' Sweeps single-leg calls. One whose leg is a TWC originate with positive duration,
            ' and whose LegUnixTime is more than 20 below the new leg's, is processed as complete.
            ' For example, a leg at 975 against a new leg at 1000 is flushed. The new call itself
            ' never qualifies.
            For Each chiamata As CiscoIosCallData In _activeCalls.Where(Function(x) x.Legs.Count = 1).ToList()

                Dim firstleg As CiscoIosCallLeg = chiamata.Legs.First

                If firstleg.LegUnixTime < chiamata2.Legs.First.LegUnixTime - 20 AndAlso
                    firstleg.GetLegType = CiscoIos.LegTypeEnum.TWC AndAlso
                    firstleg.GetDirection = CiscoIos.LegDirectionEnum.LegOriginate AndAlso
                    firstleg.GetSessionDuration > 0 Then

                    chiamata.Process(DatabaseWriter, _extendedInsertDbCommand, EquipmentNumberingPlan, _cdrFormat.IgnoreZone)
                    _activeCalls.Remove(chiamata)

                    Logger.Debug("Call parsed and removed from buffer.")

                End If

            Next

            ' Past 500 entries, the two oldest calls are removed without being processed.
            If _activeCalls.Count > 500 Then
                _activeCalls.RemoveAt(0)
                _activeCalls.RemoveAt(0)
            End If

        End If
    End Sub
#End Region

#Region "Syslog parsing logic"

    ''' <summary>
    ''' Attaches a feature record to a buffered call that has the same connection id, or keeps the
    ''' feature in the buffer until its call leg arrives.
    ''' </summary>
    Private Sub ParseRowSyslogFeature(CallString As String)
        Dim f As CiscoIosSyslogFeature = New CiscoIosSyslogFeature(CallString)
        Logger.Debug($"Parsed new Syslog Feature record: fcid={f.FcId}")

        ' If no call records are buffered at all, the feature is dropped and not buffered.
        If Not _syslogBufferManager.GetSyslogCallRecords.Count > 0 Then Return

        Try

            'search in unprocessed calls for record with same connectionid as feature call
            Dim unprocessed As CiscoIosSyslogCallRecord = New CiscoIosSyslogCallRecord()

            'if call record exists for feature call
            If _syslogBufferManager.TryGetSyslogCallRecord(f.FcId, unprocessed) Then
                ' Picks the first leg that has no features, or that has no feature of this type
                ' yet; a non-zero Count counts as True here.
                Dim matchingLeg As CiscoIosSyslogCallLeg =
                    unprocessed.Legs _
                        .FirstOrDefault(
                            Function(l)
                                ' if feature doesn't exists in call leg append feature to call leg
                                If l.LegFeatures.Count Then
                                    Return Not l.LegFeatures.Any(Function(f2) f2.FeatureType = f.FeatureType)
                                End If
                                Return True
                            End Function)

                If Not matchingLeg Is Nothing Then
                    matchingLeg.LegFeatures.Add(f)
                    Logger.Debug("Feature record appended to call")
                Else
                    ' Every leg already has a feature of this type, so the record is kept in the
                    ' buffer instead.
                    _syslogBufferManager.Add(f)
                End If


                ' Attaching a feature can complete the record, so a save is tried right away.
                TrySaveCallRecord(unprocessed)
            Else
                _syslogBufferManager.Add(f)
            End If

        Catch ex As Exception
            Logger.Debug(ex.ToString)
        End Try
    End Sub

    Private Sub TrySaveCallRecord(record As CiscoIosSyslogCallRecord)
        ' With a null record, the null-conditional gives Nothing, which If treats as false. After
        ' a write, the id is stored so that IsCallAlreadySaved recognises later legs.
        If record?.IsFinished() Then
            record.WriteDatatabase(Me)
            _syslogBufferManager.Add(record.Id)
        End If
    End Sub

    Private Sub ParseRowSyslog(callString As String)
        Dim l As CiscoIosSyslogCallLeg = New CiscoIosSyslogCallLeg(callString, _cdrFormat.IgnoreZone)

        'if exists in saved call cache return in buffer as we may be processing old record that could not meet minimum data requirements
        If _syslogBufferManager.IsCallAlreadySaved(l.ConnectionID) Then
            _syslogBufferManager.Add(l)
            Return
        End If

        'check for any subsequent feature entry for same connectionid
        Dim list As List(Of CiscoIosSyslogFeature) = New List(Of CiscoIosSyslogFeature)()
        ' Pending features for this connection are copied onto the leg. Only features whose type
        ' the leg lacked are removed from the buffer; duplicates stay there.
        If _syslogBufferManager.GetSyslogFeatures.TryGetValue(l.ConnectionID, list) Then
            'add all features to legfeatures if not already exists
            Dim uselessList As List(Of CiscoIosSyslogFeature) = New List(Of CiscoIosSyslogFeature)()
            For Each f As CiscoIosSyslogFeature In list
                If Not l.LegFeatures.Any(Function(f2) f2.FeatureType = f.FeatureType) Then
                    l.LegFeatures.Add(f)
                Else
                    uselessList.Add(f)
                End If
            Next
            'remove all used features from syslogfeatures
            _syslogBufferManager.RemoveSyslogFeatures(l.ConnectionID, list.Except(uselessList))
        End If

        Dim currentCallRecord As CiscoIosSyslogCallRecord = New CiscoIosSyslogCallRecord()
        ' The leg joins the buffered record for its connection, or starts a new record that is
        ' added to the buffer.
        If _syslogBufferManager.TryGetSyslogCallRecord(l.ConnectionID, currentCallRecord) Then
            currentCallRecord.Legs.Add(l)
        Else
            currentCallRecord = New CiscoIosSyslogCallRecord()
            currentCallRecord.Legs.Add(l)
            _syslogBufferManager.Add(currentCallRecord)
        End If

        TrySaveCallRecord(currentCallRecord)
    End Sub

    ''' <summary>
    ''' Pairs legs by connection id without feature records. A buffered record that has a leg with a
    ''' different CallOrigin is completed by this leg and written. In any other case, a new
    ''' single-leg record is created and added to the buffer.
    ''' </summary>
    Private Sub ParseRowSyslogNoFeature(CallString As String)

        Dim rdata As CiscoIosSyslogCallLeg = New CiscoIosSyslogCallLeg(CallString, _cdrFormat.IgnoreZone)

        Dim c As CiscoIosSyslogCallRecord = New CiscoIosSyslogCallRecord()
        If _syslogBufferManager.TryGetSyslogCallRecord(rdata.ConnectionID, c) AndAlso c.Legs.Any(Function(l) l.CallOrigin <> rdata.CallOrigin) Then

            c.Legs.Add(rdata)

            c.WriteDatatabaseNoFeature(Me)
        Else

            ' primo record
            c = New CiscoIosSyslogCallRecord()
            c.Legs.Add(rdata)
            _syslogBufferManager.Add(c)

        End If
    End Sub


#End Region

End Class
