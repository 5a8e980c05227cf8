' Turns text rows from a Siemens Hipath/OpenScape 4000 call log into call records and saves them
' through DatabaseWriter. OnEquipmentChanged loads the fixed-text field layout, indexes its fields
' by name and builds the ExternalFileProcessor. It must run before any row arrives, because
' ParseRow and the three row handlers depend on StreamParser and FieldDefinitions. ParseRow splits
' each row into a DataRow and picks one handler by the VCE marker and the connection type. Each
' handler builds the call time, duration, route/trunk leg, parties and direction, then saves the
' call. Option Compare Text makes every string "=" and Select Case comparison in the file
' case-insensitive.
Option Compare Text

Imports System.Globalization
Imports System.Text
Imports Microsoft.Data.SqlClient

Imports QuataRo.Shared.Csv
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.Parser.Model
Imports QuataRo.Tariscope.Parser.Model.FixedText

Public Class ParserHipath4000
    Inherits ParserTextStream

    ''' <summary>
    ''' Returned by both PBXName and the EQUIPMENT custom command, so the two always report the same
    ''' name.
    ''' </summary>
    Private Const PBX_NAME As String = "Siemens Hipath 4000"

    '
    ' this both parsers (for right and left streams) shares the same definitions's dictionary, as OL4000 send both streams
    ' on single stream
    '
    Private _cdrFormat As FileFormat
    ''' <summary>
    ''' Stays Nothing until OnEquipmentChanged runs, so ParseRow and IsFieldConfigured fail before
    ''' then.
    ''' </summary>
    Private StreamParser As ExternalFileProcessor
    ''' <summary>
    ''' Built with the default dictionary comparer, so lookups are case-sensitive even under Option
    ''' Compare Text. A format without a DATE, TIME or DURATION field raises KeyNotFoundException in
    ''' the row handlers.
    ''' </summary>
    Private FieldDefinitions As Dictionary(Of String, Field)
    ''' <summary>
    ''' Set only by the SETYEAR custom command.
    ''' </summary>
    Private ForceYear As String

    ''' <summary>
    ''' These keys must match field names in the loaded format. A key with no column makes GetField
    ''' return an empty string instead of failing.
    ''' </summary>
    Private Const KEY_FIELD_DATE As String = "DATE"
    Private Const KEY_FIELD_TIME As String = "TIME"
    Private Const KEY_FIELD_DURATION As String = "DURATION"
    Private Const KEY_FIELD_ROUTCN As String = "ROUTCN"
    Private Const KEY_FIELD_TRUNK As String = "TKNOREAL"
    Private Const KEY_FIELD_CALLINGPARTY As String = "CALLIPTY"
    Private Const KEY_FIELD_CALLEDPARTY As String = "DESTPTY"
    Private Const KEY_FIELD_CONNTYPE As String = "CONNTYPE"
    Private Const KEY_FIELD_PIN As String = "PIN"
    Private Const KEY_FIELD_CAUSE As String = "CAUSE"
    Private Const KEY_FIELD_VCE As String = "VCE"



    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName() As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Left and right call mapping and billing are declared supported here; every other feature is
    ''' left to the base class.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.FeatureSupportLeftCallMapping, PbxParserFeature.FeatureSupportRightCallMapping, PbxParserFeature.FeatureSupportBilling
                Return True

            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds all format-dependent state whenever the equipment changes, so parsing always
    ''' follows the current layout.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        ' cache the format
        _cdrFormat = ReadCdrFormat(Of FileFormat)(Serializer.FromXml(Of FileFormat)(_cdrFormat, Encoding.UTF8.GetString(My.Resources.hipath4000_default_format)))
        ' Marked Custom so that it matches the DataFormatType given to the processor below.
        _cdrFormat.FileType = Model.FixedText.EnumFileFormat.Custom

        ' ToDictionary throws ArgumentException if two fields in the format share a name.
        FieldDefinitions = _cdrFormat.Fields.ToDictionary(Of String, Field)(Function(x) x.Name, Function(x) x)

        StreamParser = New ExternalFileProcessor() With {.CustomFormat = _cdrFormat, .DataFormatType = enumDataFormat.Custom}
        ' Init runs after CustomFormat and DataFormatType are assigned, so the processor starts
        ' with the layout loaded above.
        StreamParser.Init()
    End Sub

    ''' <summary>
    ''' parameters(0) must exist, and SETYEAR also needs parameters(1), or an
    ''' IndexOutOfRangeException is thrown. Under Option Compare Text, "setyear" matches as well.
    ''' </summary>
    Public Overrides Function CustomCommand(parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return ParserHipath4000.PBX_NAME

            Case "PREFERREDSOURCE"
                Return "Serial port"

            Case "SETYEAR"
                ' Stor year
                ForceYear = parameters(1)
                Logger.Debug("Force year:" + ForceYear)

                ' The year is kept locally and the command is still passed to the base class.
                Return MyBase.CustomCommand(parameters)

            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    ''' <summary>
    ''' Chooses among three layouts. A VCE field containing the literal text "VCE" selects the
    ''' custom layout. Otherwise an INCO, INTERN or OUTGO connection type selects OpenScape, and
    ''' anything else is treated as classic HiPath.
    ''' </summary>
    Protected Overrides Sub ParseRow(row As String)
        Dim Fields As System.Data.DataRow
        Dim ConnectionType As String

        Fields = StreamParser.ParseRow(row)

        ConnectionType = GetField(Fields, KEY_FIELD_CONNTYPE)

        Dim VceIndici = GetField(Fields, KEY_FIELD_VCE)
        ' A missing VCE column gives an empty string here, so rows in formats without that field
        ' never take the custom path.
        If VceIndici = KEY_FIELD_VCE Then
            Me.ParseCustomRowHiPath4000(Fields)
        Else
            If IsRouteNumberFromOpenScape(ConnectionType) Then
                ParseRowOpenScape4000(Fields)
            Else
                ParseRowHiPath4000(Fields)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Or evaluates all three comparisons. Text comparison means "inco" or "Outgo" also count as
    ''' OpenScape.
    ''' </summary>
    Protected Function IsRouteNumberFromOpenScape(connType As String) As Boolean
        Return connType = OpenScapeConnType.INCO.ToString() Or _
            connType = OpenScapeConnType.INTERN.ToString() Or _
            connType = OpenScapeConnType.OUTGO.ToString()
    End Function

    ''' <summary>
    ''' Works like ParseRowHiPath4000 but uses numeric direction codes, has no 99999 trunk rule, and
    ''' can drop calls from one configured extension.
    ''' </summary>
    Protected Sub ParseCustomRowHiPath4000(Fields As DataRow)
        Dim NewCall As CallItem
        Dim RouteNumber As String
        Dim TrunkNumber As String
        Dim CallingParty As String
        Dim CalledParty As String
        Dim ConnType As String
        Dim IsDeleted As Boolean

        ' Rows that the processor could not split, or formats with no DATE field, are skipped
        ' silently.
        If (Fields Is Nothing) OrElse (Not IsFieldConfigured(KEY_FIELD_DATE)) Then Exit Sub

        IsDeleted = False
        Try
            ' "=" binds tighter than And, so this is DontProc combined with an extension match.
            ' The call is still built but is not saved. Any exception while evaluating it counts
            ' as not deleted.
            IsDeleted = (_cdrFormat.DontProc And _cdrFormat.DontProcExtension = GetField(Fields, KEY_FIELD_CALLINGPARTY))
        Catch
            IsDeleted = False
        End Try

        NewCall = DatabaseWriter.CreateCall()

        ' The date and the time come from separate fields. The time's TimeOfDay is added to the
        ' date. ParseExact throws FormatException when the text does not fit ParseFormat, and that
        ' exception leaves ParseRow.
        NewCall.CallDateTime = Date.ParseExact(GetField(Fields, KEY_FIELD_DATE), FieldDefinitions(KEY_FIELD_DATE).ParseFormat, CultureInfo.InvariantCulture)
        NewCall.CallDateTime += Date.ParseExact(GetField(Fields, KEY_FIELD_TIME), FieldDefinitions(KEY_FIELD_TIME).ParseFormat, CultureInfo.InvariantCulture).TimeOfDay
        ' A string duration is read as a clock time. For example, "00:02:15" with format
        ' "HH:mm:ss" gives 135 seconds. Any other data type is converted directly with CInt.
        With FieldDefinitions(KEY_FIELD_DURATION)
            If .DataType = TypeCode.String Then
                NewCall.CallDurationSeconds = Date.ParseExact(GetField(Fields, KEY_FIELD_DURATION), .ParseFormat, CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds
            Else
                NewCall.CallDurationSeconds = CInt(GetField(Fields, KEY_FIELD_DURATION))
            End If
        End With

        ' An unconfigured route or trunk field defaults to "0", so FormatTrunkLeg always receives
        ' a value.
        RouteNumber = If(IsFieldConfigured(KEY_FIELD_ROUTCN), GetField(Fields, KEY_FIELD_ROUTCN), "0")
        TrunkNumber = If(IsFieldConfigured(KEY_FIELD_TRUNK), GetField(Fields, KEY_FIELD_TRUNK), "0")
        CallingParty = GetField(Fields, KEY_FIELD_CALLINGPARTY)
        CalledParty = GetField(Fields, KEY_FIELD_CALLEDPARTY)
        ConnType = GetField(Fields, KEY_FIELD_CONNTYPE)

        If IsFieldConfigured(KEY_FIELD_PIN) Then NewCall.AuthCode = GetField(Fields, KEY_FIELD_PIN)
        If IsFieldConfigured(KEY_FIELD_CAUSE) Then
            Try
                ' A non-numeric cause is ignored, and TerminateReason keeps whatever CreateCall
                ' set.
                NewCall.TerminateReason = CInt(GetField(Fields, KEY_FIELD_CAUSE))
            Catch
            End Try
        End If

        ' Custom layout codes: "1" is incoming (trunk to station), "2" is internal, and anything else, including
        ' empty, is outgoing.
        Select Case ConnType
            Case "1"
                NewCall.CallDirection = CallDirection.Incoming

            Case "2"
                NewCall.CallDirection = CallDirection.Internal

            Case "0"
                NewCall.CallDirection = CallDirection.Outgoing

            Case Else
                NewCall.CallDirection = CallDirection.Outgoing
        End Select
        ' Incoming calls put the trunk leg on the originator side and store the caller as CLID.
        ' Outgoing calls put the trunk leg on the terminator side and store the called party as
        ' the dialled number.
        If NewCall.CallDirection = CallDirection.Incoming Then
            NewCall.Originator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Terminator = CalledParty
            NewCall.CLID = CallingParty
        ElseIf NewCall.CallDirection = CallDirection.Internal Then
            NewCall.Originator = CallingParty
            NewCall.Terminator = CalledParty
        Else
            NewCall.Originator = CallingParty
            NewCall.Terminator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Dialnumber = CalledParty
        End If

        ' Runs after the cause is read, so a zero-length call is always marked unanswered as
        ' UserBusy, whatever CAUSE held.
        If NewCall.CallDurationSeconds = 0 Then
            NewCall.RecordType = RecordTypeEnum.NotAnswered
            NewCall.TerminateReason = Common.EnumTerminateReason.UserBusy
        End If
        If IsDeleted = False Then
            DatabaseWriter.SaveAsync(NewCall, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Handles classic HiPath rows. It differs from the custom layout only in its direction codes
    ''' and the 99999 trunk rule.
    ''' </summary>
    Protected Sub ParseRowHiPath4000(Fields As DataRow)
        Dim NewCall As CallItem
        Dim RouteNumber As String
        Dim TrunkNumber As String
        Dim CallingParty As String
        Dim CalledParty As String
        Dim ConnType As String

        If (Fields Is Nothing) OrElse (Not IsFieldConfigured(KEY_FIELD_DATE)) Then Exit Sub

        NewCall = DatabaseWriter.CreateCall()

        NewCall.CallDateTime = Date.ParseExact(GetField(Fields, KEY_FIELD_DATE), FieldDefinitions(KEY_FIELD_DATE).ParseFormat, CultureInfo.InvariantCulture)
        NewCall.CallDateTime += Date.ParseExact(GetField(Fields, KEY_FIELD_TIME), FieldDefinitions(KEY_FIELD_TIME).ParseFormat, CultureInfo.InvariantCulture).TimeOfDay
        If FieldDefinitions(KEY_FIELD_DURATION).DataType = TypeCode.String Then
            NewCall.CallDurationSeconds = Date.ParseExact(GetField(Fields, KEY_FIELD_DURATION), FieldDefinitions(KEY_FIELD_DURATION).ParseFormat, CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds
        Else
            NewCall.CallDurationSeconds = CInt(GetField(Fields, KEY_FIELD_DURATION))
        End If

        RouteNumber = If(IsFieldConfigured(KEY_FIELD_ROUTCN), GetField(Fields, KEY_FIELD_ROUTCN), "0")
        TrunkNumber = If(IsFieldConfigured(KEY_FIELD_TRUNK), GetField(Fields, KEY_FIELD_TRUNK), "0")
        CallingParty = GetField(Fields, KEY_FIELD_CALLINGPARTY)
        CalledParty = GetField(Fields, KEY_FIELD_CALLEDPARTY)
        ConnType = GetField(Fields, KEY_FIELD_CONNTYPE)

        ' This is an ordinal Equals, so padded text such as " 99999" does not match. It must run
        ' before the Select so that the forced "S" makes the call Internal.
        If TrunkNumber.Equals("99999") Then
            ConnType = "S"
        End If

        If IsFieldConfigured(KEY_FIELD_PIN) Then NewCall.AuthCode = GetField(Fields, KEY_FIELD_PIN)
        If IsFieldConfigured(KEY_FIELD_CAUSE) Then
            Try
                NewCall.TerminateReason = CInt(GetField(Fields, KEY_FIELD_CAUSE))
            Catch
            End Try
        End If

        Select Case ConnType
            ' HiPath codes: "0" or "I" is incoming, "S" is internal, and the rest is outgoing. Option
            ' Compare Text lets "i" and "s" match too.
            Case "0", "I"
                NewCall.CallDirection = CallDirection.Incoming

            Case "S"
                NewCall.CallDirection = CallDirection.Internal

            Case "1"
                NewCall.CallDirection = CallDirection.Outgoing

            Case Else
                NewCall.CallDirection = CallDirection.Outgoing
        End Select
        If NewCall.CallDirection = CallDirection.Incoming Then
            NewCall.Originator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Terminator = CalledParty
            NewCall.CLID = CallingParty
        ElseIf NewCall.CallDirection = CallDirection.Internal Then
            NewCall.Originator = CallingParty
            NewCall.Terminator = CalledParty
        Else
            NewCall.Originator = CallingParty
            NewCall.Terminator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Dialnumber = CalledParty
        End If

        ' As in the other handlers, a zero duration overrides any CAUSE value read above.
        If NewCall.CallDurationSeconds = 0 Then
            NewCall.RecordType = RecordTypeEnum.NotAnswered
            NewCall.TerminateReason = Common.EnumTerminateReason.UserBusy
        End If

        DatabaseWriter.SaveAsync(NewCall, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Handles OpenScape rows, whose connection types are INCO, INTERN or OUTGO. An incoming or
    ''' outgoing call whose calling party is a known trunk becomes a Transit call.
    ''' </summary>
    Protected Sub ParseRowOpenScape4000(Fields As DataRow)
        Dim NewCall As CallItem
        Dim RouteNumber As String
        Dim TrunkNumber As String
        Dim CallingParty As String
        Dim CalledParty As String
        Dim ConnType As String

        If (Fields Is Nothing) OrElse (Not IsFieldConfigured(KEY_FIELD_DATE)) Then Exit Sub

        NewCall = DatabaseWriter.CreateCall()

        NewCall.CallDateTime = Date.ParseExact(GetField(Fields, KEY_FIELD_DATE), FieldDefinitions(KEY_FIELD_DATE).ParseFormat, CultureInfo.InvariantCulture)
        NewCall.CallDateTime += Date.ParseExact(GetField(Fields, KEY_FIELD_TIME), FieldDefinitions(KEY_FIELD_TIME).ParseFormat, CultureInfo.InvariantCulture).TimeOfDay
        ' always string format
        NewCall.CallDurationSeconds = Date.ParseExact(GetField(Fields, KEY_FIELD_DURATION), FieldDefinitions(KEY_FIELD_DURATION).ParseFormat, CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds
        ' Da specifiche OpenScape codice rotta di destinazione... ma poi diventa quello che chiama.
        ' Mi sembra solo per impreciso e piccolo errore Siemens
        RouteNumber = If(IsFieldConfigured(KEY_FIELD_ROUTCN), GetField(Fields, KEY_FIELD_ROUTCN), "0")
        TrunkNumber = If(IsFieldConfigured(KEY_FIELD_TRUNK), GetField(Fields, KEY_FIELD_TRUNK), "0")

        CallingParty = GetField(Fields, KEY_FIELD_CALLINGPARTY)
        CalledParty = GetField(Fields, KEY_FIELD_CALLEDPARTY)
        ConnType = GetField(Fields, KEY_FIELD_CONNTYPE)

        ' Same forced-internal rule as the HiPath handler: an exact "99999" trunk turns the row
        ' into an INTERN-like call, because "S" matches no OpenScape case.
        If TrunkNumber.Equals("99999") Then
            ConnType = "S"
        End If

        If IsFieldConfigured(KEY_FIELD_PIN) Then NewCall.AuthCode = GetField(Fields, KEY_FIELD_PIN)
        If IsFieldConfigured(KEY_FIELD_CAUSE) Then
            Try
                NewCall.TerminateReason = CInt(GetField(Fields, KEY_FIELD_CAUSE))
            Catch
            End Try
        End If

        ' INCO and OUTGO call IsTrunk, which queries the database once for each such row.
        Select Case ConnType
            Case OpenScapeConnType.INCO.ToString()
                ' An INCO row whose calling party is a known trunk is recorded as a transit
                ' call.
                If IsTrunk(CallingParty) Then
                    NewCall.CallDirection = CallDirection.Transit
                Else
                    NewCall.CallDirection = CallDirection.Incoming
                End If

            Case OpenScapeConnType.INTERN.ToString()
                NewCall.CallDirection = CallDirection.Internal

            Case OpenScapeConnType.OUTGO.ToString()
                If IsTrunk(CallingParty) Then
                    NewCall.CallDirection = CallDirection.Transit
                Else
                    NewCall.CallDirection = CallDirection.Outgoing
                End If

            Case Else
                NewCall.CallDirection = CallDirection.Outgoing
        End Select
        If NewCall.CallDirection = CallDirection.Incoming Then
            NewCall.Originator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Terminator = CalledParty
            NewCall.CLID = CallingParty
        ElseIf NewCall.CallDirection = CallDirection.Internal Then
            NewCall.Originator = CallingParty
            NewCall.Terminator = CalledParty
        ElseIf NewCall.CallDirection = CallDirection.Transit Then
            ' For Transit the calling party is itself a trunk number, so both legs are trunk legs.
            ' IsTrunk has already converted it as an Int16 before this point.
            NewCall.Originator = ParserCommon.FormatTrunkLeg(Convert.ToUInt16(CallingParty))
            NewCall.Terminator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Dialnumber = CalledParty
        Else
            NewCall.Originator = CallingParty
            NewCall.Terminator = ParserCommon.FormatTrunkLeg(RouteNumber, TrunkNumber)
            NewCall.Dialnumber = CalledParty
        End If

        If NewCall.CallDurationSeconds = 0 Then
            NewCall.RecordType = RecordTypeEnum.NotAnswered
            NewCall.TerminateReason = Common.EnumTerminateReason.UserBusy
        End If

        DatabaseWriter.SaveAsync(NewCall, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens a new connection, loads the active PBX's routes, and checks whether the formatted
    ''' trunk number equals the template of any route of type Trunk. The comparison is an exact
    ''' match against the template strings.
    ''' </summary>
    Protected Function IsTrunk(trunk As String) As Boolean

        '  This method, first of all, have to check a trunk.
        Try
            Using Connection = MSSQL.GetNewConnection(Me._connectionString)
                Dim Trunks = QuataRo.Tariscope.DAL.Routes.Instance(Connection).Load(Me.ActivePbxId)

                Dim toCheck = Trunks.Where(Function(r) r.ItemType = Route.RouteTypeEnum.Trunk).Select(Function(r) r.ItemTemplate)

                ' Builds "L" followed by six zero-padded digits, so trunk "42" becomes "L000042".
                ' Text outside the Int16 range, such as "40000", or non-numeric text throws, and
                ' the catch below returns False.
                Dim find As String = String.Format("L{0,6:000000}", Convert.ToInt16(trunk))

                IsTrunk = toCheck.Contains(find)
            End Using
        Catch ex As Exception
            ' A lookup or conversion failure means "not a trunk", so the row falls back to
            ' Incoming or Outgoing instead of Transit.
            IsTrunk = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the column's text, or DefaultValue when the column is absent. When Fields is
    ''' Nothing, the exception is caught and DefaultValue is returned, which lets ParseRow read VCE
    ''' and CONNTYPE on an unparsed row without throwing.
    ''' </summary>
    Private Shared Function GetField(Fields As DataRow, FieldName As String, Optional DefaultValue As String = "") As String
        Try
            If (Fields.Table.Columns.Contains(FieldName)) Then
                Return Fields(FieldName).ToString()
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' A field counts as configured only if the processor includes it in its output, not just
    ''' because the key constant exists.
    ''' </summary>
    Private Function IsFieldConfigured(FieldName As String) As Boolean
        Return StreamParser.IsFieldInOutput(FieldName)
    End Function
End Class
