' Turns each text row of an Avaya call-detail stream into a call record written to the Tariscope
' database. When the equipment changes, OnEquipmentChanged loads the configurable record layout
' and builds the ExternalFileProcessor that every later row goes through. ParseRow cleans a row,
' splits it into a DataRow and then fills the call in a fixed order: duration, then date and time,
' then parties and direction, then condition-code adjustments. When a UCID column is present, the
' first call seen for a UCID is saved at once and its database ID is kept in a bounded buffer, so
' that later calls with the same UCID are saved as its children. Option Compare Text makes the
' string = and Select Case comparisons below case-insensitive.
Option Compare Text

Imports System.Data
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.Parser.Model.FixedText

Public Class ParserAvayaDefinity
    Inherits ParserTextStream

    Const PBX_NAME As String = "Avaya Definity"
    ''' <summary>
    ''' Text returned by CustomCommand for the "EQUIPMENT" command.
    ''' </summary>
    Const PBX_EQUIPMENT As String = "Avaya Aura, S8800, S8730, S8710, S8700, S8500, S8400, S8300, Definity"

    ''' <summary>
    ''' Record layout from the equipment configuration; its field descriptions are trimmed and its
    ''' file type is forced to Custom before it is given to StreamParser.
    ''' </summary>
    Dim _cdrFormat As FileFormat
    ''' <summary>
    ''' Splits rows into named columns and reports which fields the layout outputs; it must exist
    ''' before ParseRow or IsFieldConfigured is called.
    ''' </summary>
    Dim StreamParser As ExternalFileProcessor
    ''' <summary>
    ''' Maps each parent UCID to the database ID of the call that first carried it; AddUcidToBuffer
    ''' keeps it in step with _ucidQueue.
    ''' </summary>
    Dim _ucidBuffer As Dictionary(Of String, Long)   ' Ucid, CallID
    ''' <summary>
    ''' UCIDs in insertion order, so the oldest buffer entry can be evicted first.
    ''' </summary>
    Dim _ucidQueue As Queue(Of String)

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the ParserAvayaDefinity class reading data from a text file or an incoming TCP/UDP channel. This allows also a Dependency Injection pattern.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ParserAvayaDefinity class reading data from a text file or an incoming TCP/UDP channel.
    ''' </summary>
    ''' <param name="ConnectionString">The valid connection string to full access to Tariscope database.</param>
    ''' <exception cref="ArgumentNullException">Thrown when ConnectionString is null.</exception>
    ''' <exception cref="ArgumentException">Thrown when ConnectionString is empty string or and invalid database connection string.</exception>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ParserAvayaDefinity class reading data from a text file or an incoming TCP/UDP channel.
    ''' </summary>
    ''' <param name="ConnectionString">The valid connection string to full access to Tariscope database.</param>
    ''' <param name="DatabaseWriter">The object which writes data into database.</param>
    ''' <exception cref="ArgumentNullException">Thrown when ConnectionString or DatabaseWriter is null.</exception>
    ''' <exception cref="ArgumentException">Thrown when ConnectionString is empty string or and invalid database connection string.</exception>
    Sub New(ByVal ConnectionString As String, ByVal DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

#End Region ' Constructors

    Public Overrides ReadOnly Property PBXName() As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' The four features named here are always reported as supported; any other feature uses the
    ''' base class answer.
    ''' </summary>
    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.SourceTextFile
                Return True
            Case PbxParserFeature.EquipmentDefinition
                Return True
            Case PbxParserFeature.ConfigurableRecord
                Return True
            Case PbxParserFeature.UcidParentId
                Return True
            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds all per-equipment state, so UCID parent links never carry over from one
    ''' configuration to the next.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()

        _ucidBuffer = New Dictionary(Of String, Long)
        _ucidQueue = New Queue(Of String)

        ' Reflect record from Equipment configuration
        _cdrFormat = Me.ReadCdrFormat(Of FileFormat)(QuataRo.Shared.Extensions.Serializer.FromXml(Of FileFormat)(_cdrFormat, My.Resources.avaya_definity_default_format))
        ' Trim value
        For Each cdrField In _cdrFormat.Fields
            ' A description that begins with a line break after trimming loses those two
            ' characters, and the result is then trimmed again.
            If cdrField.Description.Trim().StartsWith(ControlChars.CrLf) Then cdrField.Description = cdrField.Description.Trim().Substring(2)
            cdrField.Description = cdrField.Description.Trim()
        Next

        _cdrFormat.FileType = EnumFileFormat.Custom

        ' The processor is rebuilt after the format is final, because Init uses the CustomFormat
        ' and DataFormatType set just before it.
        StreamParser = New ExternalFileProcessor()
        StreamParser.CustomFormat = _cdrFormat
        StreamParser.DataFormatType = enumDataFormat.Custom
        StreamParser.Init()

        ' Perform row lenght set
        Select Case _cdrFormat.RowDelimiter
            ' For the two-character delimiters only the first character becomes RecordDelimiter. A
            ' delimiter value with no case here leaves RecordDelimiter as it was.
            Case EnumRowDelimiter.CR : RecordDelimiter = ControlChars.Cr
            Case EnumRowDelimiter.LF : RecordDelimiter = ControlChars.Lf
            Case EnumRowDelimiter.CRLF : RecordDelimiter = ControlChars.Cr
            Case EnumRowDelimiter.LFCR : RecordDelimiter = ControlChars.Lf
            Case EnumRowDelimiter.NULL : RecordDelimiter = Convert.ToChar(0)
        End Select

    End Sub

    ''' <summary>
    ''' Interacts with the parser by invoking a custom command specifying parameters configured in Equipment configuration. 
    ''' </summary>
    ''' <returns>Object returned by custom command execution.</returns>
    Public Overrides Function CustomCommand(parameters As String()) As Object
        ' Because of Option Compare Text, "equipment" matches as well as "EQUIPMENT". Any other
        ' command goes to the base class.
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return PBX_EQUIPMENT

            Case "PREFERREDSOURCE"
                Return "TCP Client"

            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    Protected Overrides Sub ParseRow(ByVal row As String)
        ' Blank rows, rows starting with "Welcome" and rows whose third character is a colon are
        ' skipped without creating a call.
        If StringExtension.IsNullOrWhitespace(row) OrElse row.StartsWith("Welcome") OrElse row.Substring(2, 1) = ":" Then Exit Sub

        ' Recupero di formattazione errata forzando resize della riga
        If row.StartsWith(Convert.ToChar(0)) Then
            ' Errore che si verifica sul mainframe
            row = row.Replace(Convert.ToChar(0), String.Empty)
        End If

        ' Elimino gli eventuali caratteri non premessi nel tracciato
        While row.StartsWith(" ") Or row.StartsWith(Convert.ToChar(0))
            ' Removes leading spaces and NULs one at a time, so the fixed-position layout lines up
            ' with the first real character.
            row = row.Substring(1)
        End While

        ' When the processor returns Nothing, the row is dropped with no call created.
        Dim recordValues = StreamParser.ParseRow(row)

        If recordValues IsNot Nothing Then
            Dim newCall = DatabaseWriter.CreateCall()

            ' Date.Now stays only when neither RecordDate nor StartDate is configured; otherwise
            ' FillCallDateTime replaces it.
            newCall.CallDateTime = Date.Now
            ' The order of these calls matters. FillCallDateTime subtracts CallDurationSeconds,
            ' and UpdateCallByCondCode moves that duration into ring time for code "H", so the
            ' duration has to be filled first.
            FillCallDuration(recordValues, newCall)
            FillCallDateTime(recordValues, newCall)
            FillCallParties(recordValues, newCall)
            UpdateCallByCondCode(recordValues, newCall)

            If IsFieldConfigured(AvayaDefinityField.Ucid) Then
                ' Check Ucid
                Dim ucid = GetField(recordValues, AvayaDefinityField.Ucid)
                Dim parentID As Long

                ' An empty UCID is never in the buffer, so such a call is saved as a parent but is
                ' not recorded for later children.
                If _ucidBuffer.TryGetValue(ucid, parentID) Then
                    ' Is a child of another call
                    newCall.ParentCallID = parentID
                    ' A child is saved asynchronously because nothing later needs its ID.
                    DatabaseWriter.SaveAsync(newCall, Nothing, Nothing)
                Else
                    ' Is a parent call
                    DatabaseWriter.Save(newCall, Nothing)
                    ' The parent is saved synchronously first so that newCall.ID holds its
                    ' database ID before the ID is buffered for later children.
                    AddUcidToBuffer(ucid, newCall.ID)
                End If
            Else
                ' Save call to database
                DatabaseWriter.SaveAsync(newCall, Nothing, Nothing)
            End If
        End If
    End Sub

#Region " Private Methods "

    ''' <summary>
    ''' Picks the direction from which circuit and number fields are filled. Val turns an empty or
    ''' non-numeric field into 0, so a missing trunk or circuit gives a trunk leg of 0.
    ''' </summary>
    Private Sub FillCallParties(ByVal recordValues As DataRow, ByVal newCall As CallItem)
        ' Get data
        Dim condCode = GetField(recordValues, AvayaDefinityField.CondCode)
        Dim callingNum = GetField(recordValues, AvayaDefinityField.CallingNum)
        Dim dialedNum = GetField(recordValues, AvayaDefinityField.DialedNum)
        Dim outCrtId = GetField(recordValues, AvayaDefinityField.OutCrtId)
        Dim inCrtId = GetField(recordValues, AvayaDefinityField.FieldInCrtId)
        Dim codeUsed = GetField(recordValues, AvayaDefinityField.CodeUsed)
        Dim codeDial = GetField(recordValues, AvayaDefinityField.CodeDial)
        Dim inTrkCode = GetField(recordValues, AvayaDefinityField.InTrkCode)
        Dim vdn = GetField(recordValues, AvayaDefinityField.Vdn)

        ' Fill call parties
        newCall.AuthCode = GetField(recordValues, AvayaDefinityField.AuthCode)
        newCall.DNIS = vdn
        newCall.ProjectCode = GetField(recordValues, AvayaDefinityField.AcctCode)

        ' When both circuit IDs are present the call went from trunk to trunk. It is stored as
        ' outgoing, with the incoming trunk leg as the originator and the outgoing trunk leg as
        ' the terminator.
        If Not StringExtension.IsNullOrWhitespace(outCrtId) AndAlso Not StringExtension.IsNullOrWhitespace(inCrtId) Then
            ' Outgoing call
            newCall.CallDirection = CallDirection.Outgoing
            newCall.Originator = ParserCommon.FormatTrunkLeg(CInt(Val(inTrkCode)), CInt(Val(inCrtId)))  ' iTrunk and iChannel
            newCall.Terminator = ParserCommon.FormatTrunkLeg(CInt(Val(codeUsed)), CInt(Val(outCrtId)))  ' oTrunk and oChannel
            newCall.Dialnumber = dialedNum.Replace("#", String.Empty)   ' When dialing with '#' Avaya adds this character to the number
            newCall.CLID = callingNum
        ElseIf Not StringExtension.IsNullOrWhitespace(callingNum) AndAlso (Not StringExtension.IsNullOrWhitespace(outCrtId) OrElse Not StringExtension.IsNullOrWhitespace(codeUsed)) Then
            ' Call from an exension to PBX trunk
            newCall.CallDirection = CallDirection.Outgoing
            newCall.Originator = callingNum
            newCall.Terminator = ParserCommon.FormatTrunkLeg(CInt(Val(codeUsed)), CInt(Val(outCrtId))) ' oTrunk and oChannel
            newCall.Dialnumber = dialedNum.Replace("#", String.Empty)
            newCall.CLID = String.Empty
        ElseIf Not StringExtension.IsNullOrWhitespace(dialedNum) AndAlso (Not StringExtension.IsNullOrWhitespace(inCrtId) OrElse Not IsFieldConfigured(AvayaDefinityField.FieldInCrtId)) AndAlso condCode <> AvayaDefinityCondCode.Internal Then
            ' Incoming call (or transit call)
            newCall.CallDirection = CallDirection.Incoming
            newCall.Originator = ParserCommon.FormatTrunkLeg(CInt(Val(inTrkCode)), CInt(Val(inCrtId)))
            newCall.Terminator = dialedNum
            newCall.Dialnumber = String.Empty
            newCall.CLID = callingNum
        Else
            ' Cannot match
            If condCode = AvayaDefinityCondCode.Internal Then
                newCall.CallDirection = CallDirection.Internal
                newCall.Originator = callingNum
                newCall.Terminator = dialedNum
                newCall.Dialnumber = String.Empty
                newCall.CLID = String.Empty
            Else
                If condCode = AvayaDefinityCondCode.Unanswered Then
                    ' Incoming unanswered call
                    newCall.CallDirection = CallDirection.Incoming
                    newCall.Originator = callingNum
                    newCall.Dialnumber = dialedNum
                    newCall.Terminator = ParserCommon.FormatTrunkLeg(0, 0)
                    newCall.CLID = String.Empty
                Else
                    newCall.CallDirection = CallDirection.Transit
                    newCall.Originator = ParserCommon.FormatTrunkLeg(0, 0)
                    newCall.Terminator = ParserCommon.FormatTrunkLeg(0, 0)
                    newCall.Dialnumber = dialedNum
                    newCall.CLID = callingNum
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the start timestamp from one time field and one date field. If the time field fails,
    ''' startTime stays midnight; if the date field fails, the date falls back to today.
    ''' </summary>
    Private Sub FillCallDateTime(ByVal recordValues As DataRow, ByVal newCall As CallItem)
        Dim startTime As Date
        Dim startHour As Short
        Dim endTime As Short

        Try
            ' With RecordTime the end time is known, so the start is found by subtracting the
            ' duration. Example: time "0005" and 600 s give a start of 23:55, so startHour = 23
            ' and endTime = 0.
            If IsFieldConfigured(AvayaDefinityField.RecordTime) Then
                ' RecordTime is the Call end TimeStamp
                startTime = Date.ParseExact(GetField(recordValues, AvayaDefinityField.RecordTime), "HHmm", System.Globalization.CultureInfo.InvariantCulture).AddSeconds(-newCall.CallDurationSeconds)
                endTime = Date.ParseExact(GetField(recordValues, AvayaDefinityField.RecordTime), "HHmm", System.Globalization.CultureInfo.InvariantCulture).Hour
                startHour = startTime.Hour
            ElseIf IsFieldConfigured(AvayaDefinityField.StartTime) Then
                ' StartTime is the Call start TimeStamp
                startTime = Date.ParseExact(GetField(recordValues, AvayaDefinityField.StartTime), "Hmmss", System.Globalization.CultureInfo.InvariantCulture)
            End If

        Catch
            Logger.Warning("Cannot found time field. Zero will be assumed. Please configure your Avaya Communication manager customized format")
        End Try

        Try
            ' Avaya hour and minute start time (Date Value), to display hour and minutes, has to sum the value of time of day.
            If IsFieldConfigured(AvayaDefinityField.RecordDate) Then
                ' RecordDate is the Call end TimeStamp (Last record of the group)
                newCall.CallDateTime = Date.ParseExact(GetField(recordValues, AvayaDefinityField.RecordDate), (From x As Field In _cdrFormat.Fields Where x.Name = AvayaDefinityField.RecordDate).First.ParseFormat, Nothing, System.Globalization.DateTimeStyles.AssumeLocal) + startTime.TimeOfDay

                ' Correct call time to yesterday when endTIme is less then StartTIme
                If endTime < startHour Then newCall.CallDateTime = newCall.CallDateTime.AddDays(-1)
            ElseIf IsFieldConfigured(AvayaDefinityField.StartDate) Then
                ' StartDate is the Call start date
                Dim dateValue As Date
                ' Tries a two-digit year first and then a four-digit year. If both fail, the
                ' exception reaches the catch below.
                If Not Date.TryParseExact(GetField(recordValues, AvayaDefinityField.StartDate), "ddMMyy", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dateValue) Then
                    dateValue = Date.ParseExact(GetField(recordValues, AvayaDefinityField.StartDate), "ddMMyyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If

                newCall.CallDateTime = dateValue + startTime.TimeOfDay
            End If

        Catch ex As Exception
            ' A date failure keeps the call with today's date at midnight instead of dropping the
            ' row.
            newCall.CallDateTime = Date.Now.Date
            Logger.Warning("Cannot found date field. Current date will be assumed. Please configure your Avaya Communication manager customized format")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the duration from sec-dur when present, otherwise from duration. A parse failure only
    ''' logs the row and leaves the duration as it was.
    ''' </summary>
    Private Sub FillCallDuration(ByVal recordValues As DataRow, ByVal newCall As CallItem)
        Try
            ' Get data
            If IsFieldConfigured(AvayaDefinityField.SecDur) Then
                Dim secDur As String = GetField(recordValues, AvayaDefinityField.SecDur)
                ' Digit positions are H MM SS. Example: "01234" gives 0 h, 12 min, 34 s = 754 s.
                newCall.CallDurationSeconds = New TimeSpan(CInt(secDur.Substring(0, 1)), CInt(secDur.Substring(1, 2)), CInt(secDur.Substring(3, 2))).TotalSeconds

            ElseIf IsFieldConfigured(AvayaDefinityField.Duration) Then
                Dim duration As String = GetField(recordValues, AvayaDefinityField.Duration)
                ' Digit positions are H MM T, where T counts units of 6 seconds. Example: "0123"
                ' gives 0 h, 12 min, 3 × 6 = 18 s, which is 738 s.
                newCall.CallDurationSeconds = New TimeSpan(CInt(duration.Substring(0, 1)), CInt(duration.Substring(1, 2)), CInt(duration.Substring(3, 1)) * 6).TotalSeconds ' Duration in 6 seconds

            Else
                Logger.Warning("Cannot found duration field. Zero will be assumed. Please configure your Avaya Communication manager customized format")
            End If

        Catch ex As Exception
            Logger.Warning("Data: " & recordValues.ToString())
        End Try
    End Sub

    Private Shared Sub UpdateCallByCondCode(ByVal recordValues As DataRow, ByVal newCall As CallItem)
        Dim condCode = GetField(recordValues, AvayaDefinityField.CondCode).ToUpper()

        Select Case condCode
            Case AvayaDefinityCondCode.Internal
                Exit Select

            Case AvayaDefinityCondCode.OperatorProcessed
                Exit Select

            Case AvayaDefinityCondCode.VeryLongCall
                Exit Select

            Case AvayaDefinityCondCode.NotCreatedRecords
                Exit Select

            Case AvayaDefinityCondCode.AarArs
                Exit Select

            Case AvayaDefinityCondCode.CallbackDelayed
                Exit Select

            Case AvayaDefinityCondCode.IncomingOrTransit
                Exit Select

            Case AvayaDefinityCondCode.Outgoing
                Exit Select

            Case AvayaDefinityCondCode.Incoming
                Exit Select

            Case AvayaDefinityCondCode.Conference
                newCall.RecordType = RecordTypeEnum.Conference
                Exit Select

            Case AvayaDefinityCondCode.Unanswered
                newCall.RecordType = RecordTypeEnum.NotAnswered
                newCall.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted
                Exit Select

            Case AvayaDefinityCondCode.UnansweredAccessForbidden
                newCall.RecordType = RecordTypeEnum.NotAnswered
                newCall.TerminateReason = EnumTerminateReason.NormalCallClearing
                Exit Select

            Case AvayaDefinityCondCode.CallStartRecord
                Exit Select

            Case AvayaDefinityCondCode.UnansweredSystemCancelled
                newCall.RecordType = RecordTypeEnum.NotAnswered
                newCall.TerminateReason = EnumTerminateReason.NormalCallClearing
                ' Code "H" treats the whole recorded duration as ringing time. This only works
                ' because FillCallDuration has already run.
                newCall.RingTimeSeconds = newCall.CallDurationSeconds
                newCall.CallDurationSeconds = 0
                Exit Select

            Case AvayaDefinityCondCode.UnansweredUserBusy
                newCall.RecordType = RecordTypeEnum.NotAnswered
                newCall.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted
                Exit Select

            Case AvayaDefinityCondCode.IncomingAnfPr
                Exit Select

            Case AvayaDefinityCondCode.OutgoingAnfPr
                Exit Select

            Case AvayaDefinityCondCode.OutgoingLongCallDisconnectedBySystem
                Exit Select

            Case AvayaDefinityCondCode.IncomingRedirectedToOutgoing
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns defaultValue, which is empty unless given, when the column is missing or reading it
    ''' fails, so callers never get Nothing. A DBNull value comes back as an empty string through
    ''' ToString.
    ''' </summary>
    Private Shared Function GetField(ByVal recordValues As DataRow, ByVal fieldName As String, Optional defaultValue As String = "") As String
        Try
            If recordValues.Table.Columns.Contains(fieldName) Then
                Return recordValues(fieldName).ToString()
            Else
                Return defaultValue
            End If

        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Answers from the current StreamParser, so it reflects only the layout loaded by the last
    ''' OnEquipmentChanged.
    ''' </summary>
    Private Function IsFieldConfigured(ByVal fieldName As String) As Boolean
        Return StreamParser.IsFieldInOutput(fieldName)
    End Function

    ''' <summary>
    ''' Only called for UCIDs not already in the buffer, so Add never meets a duplicate key from
    ''' ParseRow.
    ''' </summary>
    Private Sub AddUcidToBuffer(ByVal ucid As String, ByVal callId As Long)
        If Not StringExtension.IsNullOrWhitespace(ucid) Then
            ' Add to ucid buffer
            _ucidBuffer.Add(ucid, callId)
            _ucidQueue.Enqueue(ucid)

            ' Remove old call from buffer less than 1000 elements (23,9 min at 10 s/call or 1 day and 11 h at 450 s/call)
            If _ucidBuffer.Count > 999 Then
                ' Eviction happens once the count reaches 1000 and removes the oldest UCID, so the
                ' buffer holds at most 999 parents. For example, the 1000th parent pushes out the
                ' first one, and a child of that first call arriving later is saved as a new
                ' parent.
                _ucidBuffer.Remove(_ucidQueue.Dequeue())
            End If
        End If
    End Sub

#End Region ' Private Methods
End Class

''' <summary>
''' Column names that StreamParser outputs. They are used both as DataRow column keys and in
''' IsFieldConfigured checks.
''' </summary>
Class AvayaDefinityField
    Public Const RecordDate As String = "date"
    Public Const StartDate As String = "start-date"
    Public Const RecordTime As String = "time"
    Public Const StartTime As String = "start-time"
    Public Const SecDur As String = "sec-dur"
    Public Const Duration As String = "duration"
    Public Const CondCode As String = "cond-code"
    Public Const CallingNum As String = "calling-num"
    Public Const DialedNum As String = "dialed-num"
    Public Const OutCrtId As String = "out-crt-id"
    Public Const FieldInCrtId As String = "in-crt-id"
    Public Const CodeUsed As String = "code-used"
    Public Const CodeDial As String = "code-dial"
    Public Const InTrkCode As String = "in-trk-code"
    Public Const AuthCode As String = "auth-code"
    Public Const AcctCode As String = "acct-code"
    Public Const Ucid As String = "ucid"
    Public Const Vdn As String = "vdn"
End Class

''' <summary>
''' Condition-code values as they appear in the cond-code column. They are compared as strings in
''' FillCallParties and UpdateCallByCondCode.
''' </summary>
Class AvayaDefinityCondCode
    Public Const Internal As String = "0"
    Public Const OperatorProcessed As String = "1"
    Public Const VeryLongCall As String = "4"
    Public Const NotCreatedRecords As String = "6"
    Public Const AarArs As String = "7"
    Public Const CallbackDelayed As String = "8"
    Public Const IncomingOrTransit As String = "9"
    Public Const Outgoing As String = "A"
    Public Const Incoming As String = "B"
    Public Const Conference As String = "C"
    Public Const Unanswered As String = "E"
    Public Const UnansweredAccessForbidden As String = "F"
    Public Const CallStartRecord As String = "G"
    Public Const UnansweredSystemCancelled As String = "H"
    Public Const UnansweredUserBusy As String = "I"
    Public Const IncomingAnfPr As String = "J"
    Public Const OutgoingAnfPr As String = "K"
    Public Const OutgoingLongCallDisconnectedBySystem As String = "M"
    Public Const IncomingRedirectedToOutgoing As String = "T"
End Class
