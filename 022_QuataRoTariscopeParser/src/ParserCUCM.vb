' Turns Cisco CallManager CDR and CMR text rows into call records that are written through the
' base parser's database writer. Each row is split as CSV and classified by field count and
' content. Header rows rebuild the name-to-column maps that all later record rows are read
' through, so a header must come before its records. CDR records become CallItem objects whose
' direction, parties and parent links come from device names or the numbering plan, from transfer
' and conference leg identifiers, and from buffered earlier legs. CMR records look up the stored
' call ID for the same global call ID and insert voice quality values through a stored procedure.
' OnEquipmentChanged must run before parsing, because it creates the caches, reads the
' configuration and builds the extended insert command.
Option Compare Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DatabaseModel

Public Class ParserCUCM
    Inherits ParserTextStream

    ''' <summary>
    ''' Table that receives one extended row per saved call when ExtendedLog is on. Its writable
    ''' columns become the parameters of _cmdInsertExtended, and the GETDETAILSTABLENAME custom
    ''' command returns this name.
    ''' </summary>
    Private Const DETAILSTABLENAME As String = "CallsCCM"
    Private Const DetailsCmrTableName As String = "CallsCCMCMR"
    Private Const PBX_NAME = "Cisco CallManager"
    Private Const PBX_EQUIPMENT = "Cisco CallManager, Cisco Unified Communications Manager, CUCM"
    ''' <summary>
    ''' Finds the newest stored CallID for a CUCM global call ID. It is used only when the in-memory
    ''' ID cache yields 0 for a CMR row.
    ''' </summary>
    Private Const CALLID_FETCH_QUERY = "SELECT TOP 1 CallID FROM CallsCCM WHERE globalCallID_callId = @globalcallid ORDER BY CallID DESC"
    Private Const GLOBALCALLID_QUERY_PARAM = "@globalcallid"

    ''' <summary>
    ''' Configuration read in OnEquipmentChanged. Its flags choose between partition and IP based
    ''' aux fields, DN plane and device name direction detection, transfer splitting, and extended
    ''' logging.
    ''' </summary>
    Public _cdrFormat As CUCMConfiguration
    ''' <summary>
    ''' Maps lower-cased CDR header names to column positions. It is replaced whenever a CDR header
    ''' row arrives, and every GetItem and GetItemInteger lookup goes through it.
    ''' </summary>
    Private _fieldIndexesCdr As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Maps lower-cased CMR header names to column positions. HandleCmrRecord walks it to decide
    ''' which stored procedure parameter each column fills.
    ''' </summary>
    Private _fieldIndexesCmr As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Holds records whose destCallTerminationOnBehalfOf is 4, keyed by global call ID. Only the
    ''' first record per ID is kept, and HandleConferenceCall reads it to find parents.
    ''' </summary>
    Private _conferences As Dictionary(Of Long, CallItem)

    ''' <summary>
    ''' Transfer legs whose cause value is 393216. Their RawData is replaced by CallLegIdentifiers
    ''' so that the final joinOnBehalfOf record can find them by leg ID.
    ''' </summary>
    Private _recordsCache As List(Of CallItem)
    ''' <summary>
    ''' Maps a CUCM global call ID to the database ID of the last record saved for it, with a
    ''' capacity of 5000. CMR rows and later CDR legs with the same global call ID read it, and the
    ''' code treats 0 as no entry.
    ''' </summary>
    Private _cacheParsedRecordsId As DictionaryCache(Of Integer, Long)

    ''' <summary>
    ''' Created on the first CMR row that is written, then reused with a fresh connection for each
    ''' later row.
    ''' </summary>
    Private _cmdInsertCmr As SqlCommand
    Private _vqMetricsSubfields As List(Of String)

    ''' <summary>
    ''' Lower-case CMR column names that are never sent to the stored procedure. They are compared
    ''' against the lower-cased header keys.
    ''' </summary>
    Private _ignoredFieldsCmr() As String = {"orignodeid", "destnodeid", "origlegcallidentifier", "destlegidentifier", "origdevicename", "destdevicename", "callingpartynumber", "finalcalledpartynumber", "callingpartynumberpartition", "finalcalledpartynumberpartition"}

    ''' <summary>
    ''' Metric names whose value is passed as text. Every other VQ metric is parsed as an
    ''' invariant-culture decimal.
    ''' </summary>
    Private _vqStringMetrics() As String = {"VoRxCodec"}

    ''' <summary>
    ''' INSERT into CallsCCM with one parameter per writable column. The parameters are filled per
    ''' record by SaveExtendedInfo.
    ''' </summary>
    Private _cmdInsertExtended As SqlCommand

    Public Sub New()
        ' Simple constructor intentionally left blank
    End Sub

    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Reports the parser features this CUCM parser handles itself and passes every other feature
    ''' to the base class.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.UnifiedAlarmingFormat2,
                 PbxParserFeature.UnifiedAlarmingFormat3,
                 PbxParserFeature.ParseDetailsV3,
                 PbxParserFeature.ApiOriginSupported,
                 PbxParserFeature.CustomCommand,
                 PbxParserFeature.InOutRoute37
                Return True
            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    ''' <summary>
    ''' Resets all per-equipment state. It must run before any row is parsed, because the caches,
    ''' the configuration and the extended insert command are created only here.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        _conferences = New Dictionary(Of Long, CallItem)

        _recordsCache = New List(Of CallItem)
        _cacheParsedRecordsId = New DictionaryCache(Of Integer, Long)(5000)

        _vqMetricsSubfields = New List(Of String) From {"MLQK", "MLQKav", "MLQKmn", "MLQKmn", "MLQKmx", "ICR", "CCR", "ICRmx", "CS", "SCS", "MLQKvr"}

        ' ReadCdrFormat is given a fresh CUCMConfiguration instance to fill in from the stored
        ' settings.
        _cdrFormat = ReadCdrFormat(Of CUCMConfiguration)(New CUCMConfiguration)

        ReadNumberingPlan()

        Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
            ' With FMTONLY ON, SQL Server returns only result metadata and no rows, so
            ' GetSchemaTable lists the table's columns without reading any data.
            Dim cmd As New SqlCommand(String.Format("SET FMTONLY ON; SELECT * FROM {0};SET FMTONLY OFF", DETAILSTABLENAME), cn)
            Dim fields As New StringBuilder
            Dim values As New StringBuilder
            _cmdInsertExtended = New SqlCommand
            Dim tbl As DataTable
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                tbl = rdr.GetSchemaTable
                For Each row As DataRow In tbl.Rows
                    ' Read-only columns, such as identity or computed ones, cannot appear in an
                    ' INSERT, so they get neither a column entry nor a parameter.
                    If Not row("IsReadOnly") Then
                        Dim fieldName As String = row("ColumnName")
                        fields.Append(fieldName & ",")
                        values.Append("@" & fieldName & ",")
                        ' Each parameter starts as an empty string. SaveExtendedInfo later
                        ' overwrites the values it finds in the CDR row.
                        _cmdInsertExtended.Parameters.AddWithValue("@" & fieldName, "")
                    End If
                Next
                ' Drops the trailing comma from both lists. This relies on the table having at
                ' least one writable column, so that there is a comma to remove.
                fields.Length -= 1
                values.Length -= 1
            End Using
            Me._cmdInsertExtended.CommandText = $"INSERT INTO {DETAILSTABLENAME}({fields.ToString}) VALUES({values.ToString})"
        End Using

    End Sub

    Public Overrides Function CustomCommand(parameters() As String) As Object
        ' Under Option Compare Text these string cases match without regard to case, so
        ' "equipment" also returns the equipment list.
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return PBX_EQUIPMENT
            Case "PREFERREDSOURCE"
                Return "File"
            Case "GETDETAILSTABLENAME"
                Return DETAILSTABLENAME
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    ''' <summary>
    ''' Disposes the extended insert command after the base class has closed, because the command
    ''' was created in OnEquipmentChanged and is owned by this parser.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()

        If _cmdInsertExtended IsNot Nothing Then
            _cmdInsertExtended.Dispose()
        End If
    End Sub

    Protected Overrides Sub ParseRow(row As String)
        ' Some lines hold a record immediately followed by a quoted CDR header, joined by three
        ' quote characters. The split keeps the first two quotes with the earlier record and
        ' starts the header at the third. Only the first such join in a line is split.
        If row.Contains("""""""cdrRecordType") Then
            Dim idx As Integer = row.IndexOf("""""""cdrRecordType", StringComparison.Ordinal)
            ParseRow2(row.Substring(0, idx + 2))
            ParseRow2(row.Substring(idx + 2))
        Else
            ParseRow2(row)
        End If
    End Sub

    ''' <summary>
    ''' A numeric number counts as external only when no numbering-plan range contains it. Any
    ''' non-numeric value, such as a URI, is always external.
    ''' </summary>
    Private Function IsExternalForDnPlanes(number As String) As Boolean
        If number.IsNumeric Then
            Return Not IsDNInPlane(number)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Split CUCM transfer call
    ''' </summary>
    ''' <remarks>
    ''' Exmaple:
    ''' ... 0016080355b8,1,23,58.552^10.100.11.13^*,12,100,<CDRSourceType>1</CDRSourceType><CallType>1</CallType>,1,95,1,2,3,,00000000000,,6,,,10,GNKNG,,1284701507521891,0,,,,,,,,,,,83023,300,6,0,,3,,,,,,,,,,,12,,0,,,,1,,,0,,,,,,,0,10,60166654,,,,,,,,,
    ''' 
    ''' ... 00160803701a,1,9,06.842^10.100.11.13^705,136,100,<CDRSourceType>1</CDRSourceType><CallType>4</CallType>,1,95,1,2,3,,00000000000,,6,,,10,GNKNG,10.76.93.37,1284701507525162,0,,,,,,,,,,83023,300,6,0,,3,,,,,,,,,,,12,,0,,,,1,,,0,,,,,,,0,0,54077270,,,,,,,,
    ''' 
    ''' ... 0016080388fc,1,11,11.153^10.100.11.13^136,136,200,<CDRSourceType>1</CDRSourceType><CallType>4</CallType>,11,95,1,2,3,,00000000000,,6,,,10,GNKNG,10.76.93.7,1284701507526140,0,,,,,,,,,,83023,300,31,0,,3,,,,,,,,,,,12,,0,,,,1,,,0,,,,,,,0,0,67768475,,,,,,,,
    ''' </remarks>
    Private Sub SplitLastTransferCall(part1 As CallItem, part2 As CallItem, newCall As CallItem)
        ' Links part2 under part1 in the database, then copies the final record's duration, start
        ' time, ring time and cause onto both cached parts. The caller saves those parts again
        ' with these values. If UpdateParent throws, nothing is copied and the error is only
        ' logged.
        Try
            Dim parentID As Long

            parentID = part1.ID
            Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
                DatabaseWriter.UpdateParent(cn, part2.ID, parentID, Nothing)
            End Using

            With part1
                .CallDurationSeconds = newCall.CallDurationSeconds
                .CallDateTime = newCall.CallDateTime
                .RingTimeSeconds = newCall.RingTimeSeconds
                .TerminateReason = newCall.TerminateReason
                .ParentCallID = parentID
            End With

            With part2
                .CallDurationSeconds = newCall.CallDurationSeconds
                .CallDateTime = newCall.CallDateTime
                .RingTimeSeconds = newCall.RingTimeSeconds
                .TerminateReason = newCall.TerminateReason
                .ParentCallID = parentID
            End With
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    Private Sub SaveCallAndExtendedInfo(newCall As CallItem, fields As String())
        ' Removes one trailing "#" from each party, so "5551234#" is stored as "5551234".
        If newCall.Terminator.EndsWith("#") Then
            newCall.Terminator = newCall.Terminator.Substring(0, newCall.Terminator.Length - 1)
        End If

        If newCall.Originator.EndsWith("#") Then
            newCall.Originator = newCall.Originator.Substring(0, newCall.Originator.Length - 1)
        End If
        ' The writer calls back with its connection, and the extended CallsCCM row is written on
        ' that connection using newCall.ID.
        DatabaseWriter.Save(newCall, Sub(cn As SqlConnection)
                                         If Me._cdrFormat.ExtendedLog Then
                                             Logger.Debug("Writing extended call info")
                                             Me._cmdInsertExtended.Connection = cn
                                             Me.SaveExtendedInfo(fields, newCall.ID)
                                         End If
                                     End Sub)
        ' Records which database ID belongs to this global call ID, so that later CMR rows and CDR
        ' legs can link to it. An unreadable ID is stored under 0, because GetItemInteger returns
        ' 0 on failure.
        _cacheParsedRecordsId.Add(Me.GetItemInteger(fields, "globalCallID_callId"), newCall.ID)
    End Sub

    Private Sub HandleConferenceCall(newCall As CallItem, OrigLegID As Long, TermLegID As Long, GlobalCallID As Long)
        newCall.RecordType = RecordTypeEnum.Conference
        Dim parentCall As CallItem = Nothing
        ' The indexer throws when no conference is buffered for this global call ID. That
        ' exception is swallowed and parentCall stays Nothing. Trimming happens only after a
        ' successful lookup, and it removes the first key in enumeration order once more than 100
        ' are held.
        Try
            parentCall = _conferences(GlobalCallID)
            If _conferences.Count > 100 Then
                _conferences.Remove(_conferences.Keys.First)
            End If
        Catch ex As Exception
        End Try
        ' A "b" prefix marks a conference bridge number. The bridge becomes the formatted
        ' terminator and the dialed number is cleared.
        If newCall.Dialnumber.StartsWith("b") Then
            newCall.Terminator = ParserCommon.FormatConference(newCall.Dialnumber.Substring(1))
            newCall.Dialnumber = String.Empty
        End If
        If parentCall IsNot Nothing AndAlso parentCall.ID > 0 Then
            newCall.ParentCallID = parentCall.ID
        End If

        ' A buffered record that shares this call's originating or terminating leg is on the same
        ' side of the bridge, so it is re-parented directly. A record with crossed legs means this
        ' call was logged from the other side, so its parties, aux fields and numbers are swapped
        ' first. Either re-parenting exits the method, so at most one buffered record is updated.
        For Each pair As KeyValuePair(Of Long, CallItem) In _conferences
            Dim x As String() = pair.Value.RawData

            Dim origLegCallID As Integer = Me.GetItem(x, "origLegCallIdentifier")
            Dim destLegCallID As Integer = Me.GetItem(x, "destLegIdentifier")
            If origLegCallID = OrigLegID OrElse destLegCallID = TermLegID Then
                'Parent call was found
                If newCall.ParentCallID.GetValueOrDefault() > 0 AndAlso
                   pair.Value.ID <> newCall.ParentCallID Then
                    Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
                        DatabaseWriter.UpdateParent(cn, pair.Value.ID, newCall.ParentCallID, Nothing)
                        Return
                    End Using
                End If
            Else
                If destLegCallID = OrigLegID OrElse origLegCallID = TermLegID Then
                    Dim tmp As String = newCall.Terminator
                    newCall.Terminator = newCall.Originator
                    newCall.Originator = tmp

                    tmp = newCall.TerminatorAux
                    newCall.TerminatorAux = newCall.OriginatorAux
                    newCall.OriginatorAux = tmp

                    tmp = newCall.Dialnumber
                    newCall.Dialnumber = newCall.CLID
                    newCall.CLID = tmp

                    If newCall.ParentCallID > 0 Then
                        Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
                            DatabaseWriter.UpdateParent(cn, pair.Value.ID, newCall.ParentCallID, Nothing)
                            Return
                        End Using
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Blank rows are ignored, and one leading "#" is removed before the CSV split. Rows that
    ''' DetectRecordType cannot classify are dropped silently.
    ''' </summary>
    Private Sub ParseRow2(row As String)

        If row.IsNullOrWhitespace() Then Return
        If row.StartsWith("#") Then row = row.Substring(1)
        Dim Fields As String() = row.CsvSplit(","c)
        Logger.Debug("split complete: " & Fields.Length)
        Select Case DetectRecordType(Fields)
            Case CucmRecordType.CdrHeader
                HandleCdrHeader(Fields)
            Case CucmRecordType.CdrRecord
                HandleCdrRecord(Fields)
            Case CucmRecordType.CmrHeader
                HandleCmrHeader(Fields)
            Case CucmRecordType.CmrRecord
                HandleCmrRecord(Fields)
            Case Else
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Header names are lower-cased so that GetItem can match them whatever case callers use. A
    ''' header that repeats a column name makes Add throw.
    ''' </summary>
    Private Sub HandleCdrHeader(Fields As String())
        _fieldIndexesCdr = New Dictionary(Of String, Integer)
        For i As Integer = 0 To Fields.GetUpperBound(0)
            _fieldIndexesCdr.Add(Fields(i).ToLower, i)
        Next
    End Sub

    Private Sub HandleCmrHeader(fields As String())
        _fieldIndexesCmr = New Dictionary(Of String, Integer)
        For i As Integer = 0 To fields.GetUpperBound(0)
            _fieldIndexesCmr.Add(fields(i).ToLower, i)
        Next
    End Sub

    ''' <summary>
    ''' Runs only when ExtendedLog is on. The CDR's call ID comes from the cache, or else from a
    ''' database query by global call ID. When neither finds one, CallID is sent as NULL, because an
    ''' ExecuteScalar result of Nothing converts to 0. Any failure, such as a missing parameter, a
    ''' record shorter than its header or a bad number, logs at debug level and drops the whole row.
    ''' </summary>
    Private Sub HandleCmrRecord(fields As String())
        If Me._cdrFormat.ExtendedLog Then
            Try
                Dim cucmCallID As Integer = Me.GetItemInteger(fields, "globalCallID_callId")

                Dim callID As Long = _cacheParsedRecordsId(cucmCallID)

                Using conn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
                    If _cmdInsertCmr Is Nothing Then
                        _cmdInsertCmr = MSSQL.NewCommand(conn, "[ab_engine_ccm_addcmr]", True)
                    Else
                        _cmdInsertCmr.Connection = conn
                    End If
                    ' Parameters are reset before and after each row, so values from the previous
                    ' CMR cannot carry into columns this row leaves unset.
                    ClearSqlCommandParameters(_cmdInsertCmr)
                    If callID = 0 Then
                        Dim queryCmd = MSSQL.NewQuery(conn, CALLID_FETCH_QUERY, 0)
                        queryCmd.Parameters.AddWithValue(GLOBALCALLID_QUERY_PARAM, cucmCallID)
                        callID = queryCmd.ExecuteScalar()
                    End If

                    _cmdInsertCmr.Parameters("@CallID").Value = If(callID > 0, CObj(callID), DBNull.Value)
                    For Each pair As KeyValuePair(Of String, Integer) In _fieldIndexesCmr
                        If _ignoredFieldsCmr.Contains(pair.Key) Then Continue For
                        ' Header keys are lower-case, so these mixed-case comparisons match only
                        ' because of Option Compare Text. Each VQ column holds "name=value" pairs
                        ' separated by ";". For example, "MLQK=4.5;CCR=0.0" sets @MLQK to 4.5 and
                        ' @CCR to 0.0, and the orig and dest columns prefix the parameter name, as
                        ' in @origMLQK.
                        If pair.Key = "varVQMetrics" Then
                            If Not String.IsNullOrEmpty(fields(pair.Value)) Then
                                Dim vqMetrics As String() = fields(pair.Value).Split(";"c)
                                For j As Integer = 0 To vqMetrics.Length - 1
                                    Dim metric = vqMetrics(j).Split("="c)
                                    If _vqStringMetrics.Contains(metric(0)) Then
                                        _cmdInsertCmr.Parameters("@" & metric(0)).Value = metric(1)
                                    Else
                                        ' Invariant culture means "4.5" parses, while a comma
                                        ' decimal such as "4,5" throws and drops the row.
                                        Dim m As Decimal = Decimal.Parse(metric(1), CultureInfo.InvariantCulture)
                                        _cmdInsertCmr.Parameters("@" & metric(0)).Value = m
                                    End If
                                Next
                            End If
                        ElseIf pair.Key = "origvarVQMetrics" Then
                            If Not String.IsNullOrEmpty(fields(pair.Value)) Then
                                Dim origMetrics As String() = fields(pair.Value).Split(";"c)
                                For j As Integer = 0 To origMetrics.Length - 1
                                    Dim metric = origMetrics(j).Split("="c)
                                    If _vqStringMetrics.Contains(metric(0)) Then
                                        _cmdInsertCmr.Parameters("@orig" & metric(0)).Value = metric(1)
                                    Else
                                        Dim m As Decimal = Decimal.Parse(metric(1), CultureInfo.InvariantCulture)
                                        _cmdInsertCmr.Parameters("@orig" & metric(0)).Value = m
                                    End If
                                Next
                            End If
                        ElseIf pair.Key = "destvarVQMetrics" Then
                            If Not String.IsNullOrEmpty(fields(pair.Value)) Then
                                Dim destMetrics As String() = fields(pair.Value).Split(";"c)
                                For j As Integer = 0 To destMetrics.Length - 1
                                    Dim metric = destMetrics(j).Split("="c)
                                    If _vqStringMetrics.Contains(metric(0)) Then
                                        _cmdInsertCmr.Parameters("@dest" & metric(0)).Value = metric(1)
                                    Else
                                        Dim m As Decimal = Decimal.Parse(metric(1), CultureInfo.InvariantCulture)
                                        _cmdInsertCmr.Parameters("@dest" & metric(0)).Value = m
                                    End If
                                Next
                            End If
                        Else
                            Dim p = _cmdInsertCmr.Parameters("@" & pair.Key)
                            p.Value = fields(pair.Value)
                            ' An empty text value for an integer parameter is sent as 0 rather
                            ' than as an empty string.
                            If p.SqlDbType = SqlDbType.Int Then
                                If p.Value.Equals(String.Empty) Then
                                    p.Value = 0
                                End If
                            End If
                        End If
                    Next
                    _cmdInsertCmr.ExecuteNonQuery()

                    ClearSqlCommandParameters(_cmdInsertCmr)
                    Return
                End Using
            Catch ex As Exception
                Logger.Debug(ex.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets values to DBNull instead of removing the parameters, so the command keeps its parameter
    ''' set and types between rows.
    ''' </summary>
    Private Shared Sub ClearSqlCommandParameters(cmd As SqlCommand)
        For Each param As SqlParameter In cmd.Parameters
            param.Value = DBNull.Value
        Next
    End Sub

    ''' <summary>
    ''' Only records whose cdrRecordType is 1 are processed. A missing or unreadable type reads as 0
    ''' and is skipped.
    ''' </summary>
    Private Sub HandleCdrRecord(fields As String())
        If GetItemInteger(fields, "cdrRecordType") <> 1 Then
            Return
        End If
        Logger.Debug("CDR data record")

        Dim newCall As CallItem
        newCall = DatabaseWriter.CreateCall()

        newCall.RawData = fields

        ' Val returns 0 for empty text, so the destination cause is used when the originating
        ' cause is absent or 0.
        newCall.TerminateReason = Val(GetItem(fields, "origCause_Value"))
        If newCall.TerminateReason = 0 Then
            newCall.TerminateReason = Val(GetItem(fields, "destCause_value"))
        End If

        Dim origDeviceName As String = GetItem(fields, "origDeviceName")
        Dim destDeviceName As String = GetItem(fields, "destDeviceName")
        Dim callingNumber As String = GetItem(fields, "callingPartyNumber")
        Dim calledNumber As String = GetItem(fields, "finalCalledPartyNumber")
        Dim originalCalledNumber As String = GetItem(fields, "originalCalledPartyNumber")
        Dim origCauseValue As String = GetItem(fields, "origCause_Value")
        Dim callDestCauseValue As String = GetItem(fields, "destCause_value")
        Dim origIpAddr As String = GetItem(fields, "origIPAddr")
        Dim destIpAddr As String = GetItem(fields, "destIPAddr")

        Dim cucmCallingNumberPartition As String = GetItem(fields, "callingPartyNumberPartition")
        Dim cucmOriginalCalledNumberPartition As String = GetItem(fields, "originalCalledPartyNumberPartition")
        Dim cucmFinalCalledNumberPartition As String = GetItem(fields, "finalCalledPartyNumberPartition")

        Dim cdrTransferState As String = GetItem(fields, "joinOnBehalfOf")
        Dim huntPilotDN As String = GetItem(fields, "huntPilotDN")

        Dim isCallingExternal As Boolean = False
        Dim isCalledExternal As Boolean = False

        ' Strips one leading "+" from each number, so "+441234" becomes "441234".
        If callingNumber.Length > 0 AndAlso callingNumber.Substring(0, 1) = "+" Then
            callingNumber = callingNumber.Substring(1)
        End If
        If calledNumber.Length > 0 AndAlso calledNumber.Substring(0, 1) = "+" Then
            calledNumber = calledNumber.Substring(1)
        End If
        If originalCalledNumber.Length > 0 AndAlso originalCalledNumber.Substring(0, 1) = "+" Then
            originalCalledNumber = originalCalledNumber.Substring(1)
        End If

        ' Direction comes either from numbering-plan ranges applied to the numbers, or from the
        ' shape of the device names checked by IsExternal.
        If _cdrFormat.DNPlanesForCallType Then
            isCallingExternal = IsExternalForDnPlanes(callingNumber)
            isCalledExternal = IsExternalForDnPlanes(calledNumber)
        Else
            isCallingExternal = IsExternal(origDeviceName)
            isCalledExternal = IsExternal(destDeviceName)
        End If

        ' A caller starting with "b" is a conference bridge. It is formatted as one and always
        ' counted as internal.
        If callingNumber.StartsWith("b") Then
            callingNumber = ParserCommon.FormatConference(callingNumber.Substring(1))
            isCallingExternal = False
        End If

        newCall.DetectCallDirection(isCallingExternal, isCalledExternal)
        Logger.Debug("Call direction: {0}", newCall.CallDirection)

        Select Case newCall.CallDirection
            Case CallDirection.Incoming
                ' Incoming calls show the originating gateway as originator. CLID is kept only
                ' when the calling number is numeric.
                newCall.Originator = ParserCommon.FormatGateway(TryIpToString(origIpAddr))
                newCall.Terminator = calledNumber
                newCall.Dialnumber = String.Empty

                newCall.CLID = If(callingNumber.IsNumeric(), callingNumber, String.Empty)

                If _cdrFormat.EnablePartitions Then
                    ' With partitions enabled, the aux field has the form "number@partition", for
                    ' example "1001@PT_A". Otherwise it holds the decoded IP address.
                    newCall.TerminatorAux = $"{ newCall.Terminator }@{ cucmOriginalCalledNumberPartition }"
                Else
                    newCall.TerminatorAux = TryIpToString(destIpAddr)
                End If

            Case CallDirection.Internal
                newCall.Originator = callingNumber
                newCall.Terminator = calledNumber
                newCall.Dialnumber = String.Empty
                newCall.CLID = String.Empty

                If _cdrFormat.EnablePartitions Then
                    newCall.OriginatorAux = $"{ newCall.Originator }@{ cucmCallingNumberPartition }"
                    newCall.TerminatorAux = $"{ newCall.Terminator }@{ cucmFinalCalledNumberPartition }"
                Else
                    newCall.OriginatorAux = TryIpToString(origIpAddr)
                    newCall.TerminatorAux = TryIpToString(destIpAddr)
                End If
            Case CallDirection.Transit
                newCall.Originator = ParserCommon.FormatGateway(TryIpToString(origIpAddr))
                newCall.Terminator = ParserCommon.FormatGateway(TryIpToString(destIpAddr))
                newCall.Dialnumber = calledNumber
                ' The partition's leading number, when it is above 0, is prefixed to the caller.
                ' For example, partition "370x" and caller "612345" give "370612345", and a
                ' partition with no leading digits adds nothing.
                newCall.CLID = If(Val(cucmCallingNumberPartition) > 0, CStr(Val(cucmCallingNumberPartition)), String.Empty) & callingNumber
            ' Covers the outgoing direction and any other value DetectCallDirection may set.
            Case Else ' OutgoingTrunk
                newCall.Originator = callingNumber
                newCall.Terminator = ParserCommon.FormatGateway(TryIpToString(destIpAddr))
                newCall.Dialnumber = calledNumber
                newCall.CLID = String.Empty
                If _cdrFormat.EnablePartitions Then
                    newCall.OriginatorAux = $"{ newCall.Originator }@{ cucmCallingNumberPartition }"
                Else
                    newCall.OriginatorAux = TryIpToString(origIpAddr)
                End If
        End Select

        ' Uzklausa QEX43 del dialnumerio pakeitimo
        If _cdrFormat.EnableOutpulsedAsDialed Then
            ' Only transit and outgoing calls take their dialed number from
            ' outpulsedCalledPartyNumber. If that column is absent, GetItem makes the number
            ' empty.
            If newCall.CallDirection = CallDirection.Transit OrElse newCall.CallDirection = CallDirection.Outgoing Then
                newCall.Dialnumber = Me.GetItem(fields, "outpulsedCalledPartyNumber")
            End If
        End If

        Logger.Debug($"Call: {newCall.Originator}-{newCall.Terminator}, {newCall.CLID}-{newCall.Dialnumber}")

        newCall.AuthCode = GetItem(fields, "authCodeDescription")
        newCall.ProjectCode = GetItem(fields, "clientMatterCode")

        newCall.ParentCallID = Nothing
        newCall.CallDurationSeconds = Val(GetItem(fields, "duration"))
        newCall.DNIS = huntPilotDN
        ' Start time is disconnect minus duration. For example, a disconnect at Unix time
        ' 1000000100 with a 40-second duration starts at 1000000060.
        newCall.CallDateTime = ParserCommon.GetDateFromUnix(CLng(GetItem(fields, "dateTimeDisconnect"))).AddSeconds(-newCall.CallDurationSeconds)

        ' A connect time of 0 marks an unanswered call, and its ring time runs to disconnect. For
        ' example, origination 100 and connect 112 give 12 seconds.
        If GetItemInteger(fields, "dateTimeConnect") = 0 Then
            newCall.RecordType = RecordTypeEnum.NotAnswered
            newCall.RingTimeSeconds = Val(GetItem(fields, "dateTimeDisconnect")) - Val(GetItem(fields, "dateTimeOrigination"))
        Else
            newCall.RingTimeSeconds = Val(GetItem(fields, "dateTimeConnect")) - Val(GetItem(fields, "dateTimeOrigination"))
        End If

        ' When the dialed number starts with the configured prefix, that prefix becomes the auth
        ' code. For example, prefix "77" and dialed "77123" give auth code "77".
        If _cdrFormat.PrefixAsAuthCode.IsNotEmpty AndAlso
            newCall.Dialnumber.IsLike(_cdrFormat.PrefixAsAuthCode & "*") Then
            newCall.AuthCode = newCall.Dialnumber.Substring(0, _cdrFormat.PrefixAsAuthCode.Length)
        End If

        Dim cucmOrigIdCallId As Long = CLng(GetItem(fields, "origLegCallIdentifier"))
        Dim cucmDestLegCallID As Long = CLng(GetItem(fields, "destLegIdentifier"))
        Dim cucmGlobalCallID As Long = CLng(GetItem(fields, "globalCallID_callId"))
        Dim cucmOriginalSpan As Long = CLng(GetItem(fields, "origSpan"))

        ' A value of 4 here marks the record as a transfer and buffers it for conference parent
        ' lookup. Only the first record for each global call ID is kept.
        If GetItemInteger(fields, "destCallTerminationOnBehalfOf") = 4 Then
            newCall.RecordType = RecordTypeEnum.Transfer
            If _conferences.ContainsKey(cucmGlobalCallID) = False Then
                _conferences.Add(cucmGlobalCallID, newCall)
                Logger.Debug("Total conferences buffered: {0}", _conferences.Count)
            End If
        ElseIf CInt(origCauseValue) = 393216 OrElse CInt(callDestCauseValue) = 393216 Then
            ' Not a last records, but marked as transfer record.
            newCall.RecordType = RecordTypeEnum.Transfer

            ' The cached copy carries only its leg IDs, because that is all the later transfer
            ' match reads.
            Dim x As New CallLegIdentifiers()
            x.OrigLegCallID = cucmOrigIdCallId
            x.DestLegCallID = cucmDestLegCallID
            x.GlobalCallID = cucmGlobalCallID

            newCall.RawData = x
            _recordsCache.Add(newCall)
        Else
            'FOR TRANSFER CALL or CONFERENCE CALL
            Select Case CInt(cdrTransferState)
                Case CucmCdrJoinOnBehalf.FromTransfer ' CDR joined on transfer
                    newCall.RecordType = RecordTypeEnum.Transfer

                    Dim part1 As CallItem = Nothing           'CallItem that contain leg of origLegCallIdentifier <> 0
                    Dim part2 As CallItem = Nothing           'CallItem that contain leg of destLegIdentifier <> 0

                    ' part1 is the cached leg that shares this record's originating leg, and part2
                    ' the one that shares its destination leg. When several legs match, the last
                    ' one in the list wins. A leg whose originating ID equals origSpan passes its
                    ' parent on.
                    For Each call1 As CallItem In _recordsCache
                        Dim Legs As CallLegIdentifiers = call1.RawData

                        If Legs.OrigLegCallID = cucmOrigIdCallId OrElse Legs.DestLegCallID = cucmOrigIdCallId Then
                            part1 = call1

                            If Legs.OrigLegCallID = cucmOriginalSpan Then
                                newCall.ParentCallID = call1.ParentCallID
                            End If
                        End If

                        If Legs.OrigLegCallID = cucmDestLegCallID OrElse Legs.DestLegCallID = cucmDestLegCallID Then
                            part2 = call1
                        End If
                    Next

                    ' When both parts are found, the final record is not saved itself. Its timing
                    ' is folded into both parts, which are saved again with this record's fields.
                    ' Otherwise the record is saved alone. Return skips the DN plane filter and
                    ' the general save below.
                    If _cdrFormat.SplitLastTransferRecord Then
                        If part1 IsNot Nothing AndAlso part2 IsNot Nothing Then
                            SplitLastTransferCall(part1, part2, newCall)
                            Me.SaveCallAndExtendedInfo(part1, fields)
                            Me.SaveCallAndExtendedInfo(part2, fields)
                        Else
                            Me.SaveCallAndExtendedInfo(newCall, fields)
                            Logger.Warning("Cannot find first parts of this transfer call")
                        End If

                        If _cdrFormat.EnableOutpulsedAsDialed And
                           (newCall.CallDirection = CallDirection.Transit Or newCall.CallDirection = CallDirection.Outgoing) Then
                            newCall.Dialnumber = Me.GetItem(fields, "outpulsedCalledPartyNumber")
                        End If

                        Return
                    Else
                        ' Without splitting, the final record becomes a child of the first part.
                        ' Re-parenting only happens when both parts already have database IDs.
                        If part1 IsNot Nothing AndAlso part1.ID > 0 Then
                            newCall.ParentCallID = part1.ID
                        End If

                        If part1 IsNot Nothing AndAlso part2 IsNot Nothing AndAlso part1.ID > 0 AndAlso part2.ID > 0 Then
                            Me.UpdateConsulativeTransferParent(newCall, part1, part2)
                        End If
                    End If
                Case CucmCdrJoinOnBehalf.Conference  'Conference call
                    HandleConferenceCall(newCall, cucmOrigIdCallId, cucmDestLegCallID, cucmGlobalCallID)
                Case 27  '#CONFERENCE_CALL
                    ' Incoming records with join value 27 are dropped. Other directions continue
                    ' to the general save.
                    If newCall.CallDirection = CallDirection.Incoming Then
                        'DO NOT WRITE REPEATED RECORD FOR TRANSFER
                        Return
                    End If
            End Select
        End If


        ' When DN planes are enabled, a record is saved only if either party falls inside a plane.
        ' Gateway strings are never in a plane, because IsDNInPlane returns False for non-numeric
        ' text.
        If _cdrFormat.UseDNPlanes = False OrElse (IsDNInPlane(newCall.Originator) OrElse IsDNInPlane(newCall.Terminator)) Then
            'Write transfer record only if originator or terminator numbers are in DN planes

            If _cdrFormat.IgnoreNoAnswered = False OrElse newCall.RecordType <> RecordTypeEnum.NotAnswered Then
                ' A call forwarded away from its original number, without a hunt pilot, is stored
                ' as two records. The first runs from the caller to the original number, and the
                ' second from the original number onward, with the first as its parent. Under
                ' Option Compare Text this inequality ignores letter case.
                If Not calledNumber = originalCalledNumber Then
                    If Not originalCalledNumber.IsNullOrWhitespace AndAlso
                       huntPilotDN.IsNullOrWhitespace() Then
                        Dim NewNumbers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        NewNumbers.Add("callingPartyNumber", callingNumber)
                        NewNumbers.Add("originalCalledPartyNumber", originalCalledNumber)
                        NewNumbers.Add("finalCalledPartyNumber", calledNumber)

                        Dim items As List(Of CallItem) = New List(Of CallItem)
                        Select Case newCall.CallDirection
                            Case CallDirection.Internal
                                items = SplitCallForInternal(newCall, NewNumbers)
                            Case CallDirection.Incoming
                                items = SplitCallForIncoming(newCall, NewNumbers)
                            Case CallDirection.Outgoing
                                items = SplitCallForOutgoing(newCall, NewNumbers)
                            Case CallDirection.Transit
                                items = SplitCallForTransit(newCall, NewNumbers)
                        End Select

                        SaveCallAndExtendedInfo(items(0), fields)

                        newCall.ID = items(0).ID
                        newCall.ParentCallID = items(0).ID

                        newCall = items(1)
                        If _cdrFormat.EnableOutpulsedAsDialed Then
                            If newCall.CallDirection = CallDirection.Transit OrElse newCall.CallDirection = CallDirection.Outgoing Then
                                newCall.Dialnumber = Me.GetItem(fields, "outpulsedCalledPartyNumber")
                            End If
                        End If

                        newCall.ParentCallID = items(0).ID
                    End If
                End If
                ' When an earlier record with the same global call ID was saved, it becomes the
                ' parent, replacing the parent set by the forwarding split.
                Dim cucmParentCallID As Long = _cacheParsedRecordsId.Item(CInt(cucmGlobalCallID))
                If cucmParentCallID <> 0 Then
                    newCall.ParentCallID = cucmParentCallID
                End If

                SaveCallAndExtendedInfo(newCall, fields)

                ' Copy callid to parentcallid so we can use PARENTCALLID for independence on dialplans
                If Not newCall.ParentCallID.HasValue Then newCall.ParentCallID = newCall.ID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Classifies a row by its field count. A first field of "INTEGER" marks a type row and is
    ''' skipped. Rows of 10 to 30 fields are CMR, unless the first field is the header name. Rows of
    ''' 31 to 50 fields are a CMR header if any field equals "jitter" or "origjitter" exactly, a CMR
    ''' record if a field contains "MLQK=" or "CCR=", and otherwise unknown. Longer rows are CDR,
    ''' with "cdrRecordType" first marking the header.
    ''' </summary>
    Private Shared Function DetectRecordType(fields As String()) As CucmRecordType
        If fields(0) = "INTEGER" Then
            Return CucmRecordType.Unknown
        End If
        Select Case fields.Length
            Case < 10
                Return CucmRecordType.Unknown
            Case 10 To 30
                If fields(0) = "cdrRecordType" Then
                    Return CucmRecordType.CmrHeader
                Else
                    Return CucmRecordType.CmrRecord
                End If
            Case 31 To 50
                If fields.Contains("jitter") Or fields.Contains("origjitter") Then
                    Return CucmRecordType.CmrHeader
                ElseIf IsCMRRecord(fields) Then
                    Return CucmRecordType.CmrRecord
                Else
                    Return CucmRecordType.Unknown
                End If
            Case > 50
                If fields(0) = "cdrRecordType" Then
                    Return CucmRecordType.CdrHeader
                Else
                    Return CucmRecordType.CdrRecord
                End If
            Case Else
                Return CucmRecordType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' True as soon as any field contains an MLQK or CCR metric pair. The check is case-sensitive,
    ''' because String.Contains ignores Option Compare.
    ''' </summary>
    Private Shared Function IsCMRRecord(fields As String()) As Boolean
        For Each field As String In fields
            If field.Contains("MLQK=") Or field.Contains("CCR=") Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The connection is reassigned on each call, because the insert command outlives any single
    ''' connection.
    ''' </summary>
    Private Sub WriteExtendedCallData(cn As SqlConnection, Fields() As String, NewCall As CallItem)
        If Me._cdrFormat.ExtendedLog Then
            Logger.Debug("Writing extended call info")
            Me._cmdInsertExtended.Connection = cn
            Me.SaveExtendedInfo(Fields, NewCall.ID)
        End If
    End Sub

    ''' <summary>
    ''' When the first leg was outgoing but the final record reads as incoming, the final record is
    ''' turned into an outgoing call with its parties and numbers swapped. That change takes effect
    ''' when the caller saves it later. In every case part2 is re-parented under part1.
    ''' </summary>
    Private Sub UpdateConsulativeTransferParent(NewCall As CallItem, Part1 As CallItem, Part2 As CallItem)
        Logger.Debug("Update parent")
        Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
            If Part1.CallDirection = CallDirection.Outgoing AndAlso NewCall.CallDirection = CallDirection.Incoming Then
                NewCall.CallDirection = CallDirection.Outgoing
                Dim x As String = NewCall.Originator
                NewCall.Originator = NewCall.Terminator
                NewCall.Terminator = x
                x = NewCall.CLID
                NewCall.CLID = NewCall.Dialnumber
                NewCall.Dialnumber = x
            End If
            Me.DatabaseWriter.UpdateParent(cn, Part2.ID, Part1.ID, Nothing)
        End Using
    End Sub


    ''' <summary>
    ''' Replaces the field array in RawData for cached transfer legs, so that the joinOnBehalfOf
    ''' match can compare leg IDs directly.
    ''' </summary>
    <Serializable()>
    Friend Class CallLegIdentifiers
        Public Property OrigLegCallID As Long
        Public Property DestLegCallID As Long
        Public Property GlobalCallID As Long
    End Class

    ''' <summary>
    ''' A deep clone lets each split record change its parties without touching the original call or
    ''' its sibling.
    ''' </summary>
    Private Shared Function CloneCallItem(NewCall As CallItem) As CallItem
        Return NewCall.DeepClone()
    End Function

    ''' <summary>
    ''' Copies each CDR column into the parameter of the same name, skipping columns that have no
    ''' parameter and logging index errors one field at a time. Parameters not set here keep their
    ''' previous value, which starts as an empty string. CallsCCM must have a CallID column, because
    ''' that lookup is outside the Try. An insert failure is logged and not rethrown.
    ''' </summary>
    Private Sub SaveExtendedInfo(Fields() As String, CallID As Long)
        For Each Kvp In _fieldIndexesCdr
            Try
                If _cmdInsertExtended.Parameters.Contains("@" & Kvp.Key) Then
                    _cmdInsertExtended.Parameters("@" & Kvp.Key).Value = Fields(Kvp.Value)
                End If
            Catch
                Logger.Debug("Cannot set field {0} to value index {1}", Kvp.Key.ToString(), Kvp.Value.ToString())
            End Try
        Next

        _cmdInsertExtended.Parameters("@CallID").Value = CallID
        Try
            _cmdInsertExtended.ExecuteNonQuery()
        Catch ex As Exception
            Logger.[Error]("Cannot write extended info: {0}", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Any failure, such as no header yet, an unknown column or a record shorter than the header,
    ''' returns an empty string.
    ''' </summary>
    Private Function GetItem(Fields() As String, FieldName As String) As String
        Dim value As String
        Try
            value = Fields(_fieldIndexesCdr(FieldName.ToLower))
            Return value
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 for a missing column, empty text or text that cannot convert to an integer.
    ''' </summary>
    Private Function GetItemInteger(Fields() As String, FieldName As String) As Integer
        Try
            Return CInt(Fields(_fieldIndexesCdr(FieldName.ToLower)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The number is converted implicitly to Decimal, so non-numeric or empty text throws and
    ''' returns False. Ranges are inclusive: with a plan from 1000 to 1999, "1999" is inside and
    ''' "2000" is not.
    ''' </summary>
    Private Function IsDNInPlane(DN As String) As Boolean
        Try
            Dim dnVal As Decimal = DN
            Return EquipmentNumberingPlan.Any(Function(itm) dnVal >= itm.FromDN AndAlso dnVal <= itm.ToDN)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A name of 14 to 17 characters whose last 12 characters are all hex digits (0-9 or a-f, in
    ''' either case) counts as internal. For example, "SEP00112233AABB" is internal. Any other
    ''' length, or any non-hex character among the last 12, counts as external.
    ''' </summary>
    Private Shared Function IsExternal(DeviceName As String) As Boolean
        Select Case DeviceName.Length
            Case 14 To 17
                For i As Integer = DeviceName.Length To DeviceName.Length - 11 Step -1
                    If Convert.ToInt32(DeviceName.Substring(i - 1, 1).ToLower()(0)) < 48 OrElse Convert.ToInt32(DeviceName.Substring(i - 1, 1).ToLower()(0)) > 57 Then
                        If Convert.ToInt32(DeviceName.Substring(i - 1, 1).ToLower()(0)) < 97 OrElse Convert.ToInt32(DeviceName.Substring(i - 1, 1).ToLower()(0)) > 102 Then
                            Return True
                        End If
                    End If
                Next
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Shared Function IPToString(p1 As Integer) As String
        Dim adr As IPAddress = New IPAddress(BitConverter.GetBytes(p1))
        Return adr.ToString()
    End Function

    ''' <summary>
    ''' The string is converted implicitly to Integer. Empty, non-numeric or out-of-range text
    ''' returns an empty string instead of throwing.
    ''' </summary>
    Private Shared Function TryIpToString(p1 As String) As String
        Try
            Return IPToString(p1)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The first record runs from the caller to the original number as incoming, with the caller as
    ''' CLID. The second keeps the final terminator and runs from the original number as internal.
    ''' </summary>
    Private Shared Function SplitCallForIncoming(InitialCall As CallItem, Numbers As Dictionary(Of String, String)) As List(Of CallItem)
        Dim Original As CallItem = CloneCallItem(InitialCall)
        Original.Terminator = Numbers("originalCalledPartyNumber")
        Original.Dialnumber = String.Empty
        Original.CLID = Numbers("callingPartyNumber")
        Original.CallDirection = CallDirection.Incoming

        Dim Altered As CallItem = CloneCallItem(InitialCall)
        Altered.Originator = Numbers("originalCalledPartyNumber")
        Altered.Dialnumber = String.Empty
        Altered.CLID = String.Empty
        Altered.CallDirection = CallDirection.Internal

        Dim result As New List(Of CallItem)
        result.Add(Original)
        result.Add(Altered)
        Return result
    End Function

    ''' <summary>
    ''' Both records come from an internal call. The first, which ends at the original number, is
    ''' marked incoming, and the second, which starts at the original number, is marked internal.
    ''' Neither keeps a CLID or dialed number.
    ''' </summary>
    Private Shared Function SplitCallForInternal(InitialCall As CallItem, Numbers As Dictionary(Of String, String)) As List(Of CallItem)
        Dim Original As CallItem = CloneCallItem(InitialCall)
        Original.Terminator = Numbers("originalCalledPartyNumber")
        Original.Dialnumber = String.Empty
        Original.CLID = String.Empty
        Original.CallDirection = CallDirection.Incoming

        Dim Altered As CallItem = CloneCallItem(InitialCall)
        Altered.Originator = Numbers("originalCalledPartyNumber")
        Altered.Dialnumber = String.Empty
        Altered.CLID = String.Empty
        Altered.CallDirection = CallDirection.Internal

        Dim result As New List(Of CallItem)
        result.Add(Original)
        result.Add(Altered)
        Return result
    End Function

    ''' <summary>
    ''' The first record is an internal leg to the original number. The second is outgoing from the
    ''' original number, with the final called number as its dialed number.
    ''' </summary>
    Private Shared Function SplitCallForOutgoing(InitialCall As CallItem, Numbers As Dictionary(Of String, String)) As List(Of CallItem)
        Dim Original As CallItem = CloneCallItem(InitialCall)
        Original.Terminator = Numbers("originalCalledPartyNumber")
        Original.Dialnumber = String.Empty
        Original.CLID = String.Empty
        Original.CallDirection = CallDirection.Internal

        Dim Altered As CallItem = CloneCallItem(InitialCall)
        Altered.Originator = Numbers("originalCalledPartyNumber")
        Altered.CallDirection = CallDirection.Outgoing
        Altered.Dialnumber = Numbers("finalCalledPartyNumber")
        Altered.CLID = String.Empty

        Dim result As New List(Of CallItem)
        result.Add(Original)
        result.Add(Altered)
        Return result
    End Function

    ''' <summary>
    ''' The first record is incoming to the original number, with the caller as CLID. The second is
    ''' outgoing from the original number and dials the final called number.
    ''' </summary>
    Private Shared Function SplitCallForTransit(InitialCall As CallItem, Numbers As Dictionary(Of String, String)) As List(Of CallItem)
        Dim Original As CallItem = CloneCallItem(InitialCall)
        Original.Terminator = Numbers("originalCalledPartyNumber")
        Original.Dialnumber = String.Empty
        Original.CLID = Numbers("callingPartyNumber")
        Original.CallDirection = CallDirection.Incoming

        Dim Altered As CallItem = CloneCallItem(InitialCall)
        Altered.Originator = Numbers("originalCalledPartyNumber")
        Altered.Dialnumber = Numbers("finalCalledPartyNumber")
        Altered.CLID = String.Empty
        Altered.CallDirection = CallDirection.Outgoing

        Dim result As New List(Of CallItem)
        result.Add(Original)
        result.Add(Altered)
        Return result
    End Function


End Class
