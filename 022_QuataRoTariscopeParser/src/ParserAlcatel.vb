' Turns Alcatel OmniPCX Enterprise call-record text into call items saved through DatabaseWriter.
' ParseRow reads each line and sends it to one of three formats: a two-line printout (a first row
' with subscriber, time and duration, then a second row with dialled number, trunk and call type),
' a "#" header that defines fixed-width field positions, or a raw ticket found by its "ED" marker
' and read with the built-in FieldDescription. _waitForSecondLine and _callItem carry a pending
' printout record from one row to the next. FieldPositions is filled from a header and then read
' by GetField. _cache and _transitBuffer let transfer records find their parent call.
' OnEquipmentChanged must run before parsing because it loads _cdrFormat and creates the caches.
' Option Compare Text makes every "=" and Select Case string test below case-insensitive.
Option Compare Text

Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common

Public Class ParserAlcatel : Inherits ParserTextStream
    Const PBX_NAME = "Alcatel OmniPCX Enterprise"

    ''' <summary>
    ''' Loaded in OnEquipmentChanged; supplies DateFormat, AdvanceDurationInfo and
    ''' TariffTransferOnActualSpeaker.
    ''' </summary>
    Dim _cdrFormat As AlcatelConfiguration
    ''' <summary>
    ''' Holds completed two-line calls by GetRecordCacheKey so later transfer rows can take their ID
    ''' as ParentCallID.
    ''' </summary>
    Dim _cache As DictionaryCache(Of RecordCacheKey, CallItem)
    ''' <summary>
    ''' Filled only by transit second rows, and only when the key is not already present, so the
    ''' first item stored under a key stays.
    ''' </summary>
    Dim _cacheTransit As DictionaryCache(Of RecordCacheKey, CallItem)
    ''' <summary>
    ''' Transfer tickets saved by ParseDataRow, matched to later tickets by start time and called
    ''' number, and purged after eight hours.
    ''' </summary>
    Dim _transitBuffer As New List(Of AlcatelOXETempData)
    ''' <summary>
    ''' True between a printout first row and its second row; _callItem is the half-built item
    ''' during that gap.
    ''' </summary>
    Private _waitForSecondLine As Boolean
    Private _callItem As CallItem
    ''' <summary>
    ''' Comma-separated groups of name, 1-based start, 1-based inclusive end and an alignment
    ''' letter, which is ignored; for example "CalledNumber,6,35" becomes StartPos 5, Length 30. The
    ''' first name keeps its "#".
    ''' </summary>
    Dim FieldDescription As String =
        "#TicketVersion,1,5,L,CalledNumber,6,35,L,ChargedNumber,36,65,L,ChargedUserName,66,85,L,ChargedCostCenter,86,95,L,ChargedCompany,96,111,L,ChargedPartyNode,112,116,L,Subaddress,117,136,L,CallingNumber,137,166,L,CallType,167,168,R,CostType,169,169,N,EndDateTime,170,186,N,ChargeUnits,187,191,R,CostInfo,192,201,R,Duration,202,211,R,TrunkIdentity,212,216,R,TrunkGroupIdentity,217,221,R,TrunkNode,222,226,R,PersonalOrBusiness,227,227,N,AccessCode,228,243,L,SpecificChargeInfo,244,250,N,BearerCapability,251,251,N,HighLevelComp,252,253,R,DataVolume,254,263,R,UserToUserVolume,264,268,R,ExternFacilities,269,308,N,InternFacilities,309,348,N,CallReference,349,358,R,SegmentsRate1,359,368,R,SegmentsRate2,369,378,R,SegmentsRate3,379,388,R,ComType,389,389,N,X25IncomingFlowRate,390,391,R,X25OutgoingFlowRate,392,393,R,Carrier,394,395,R,InitialDialledNumber,396,425,L,WaitingDuration,426,430,R,EffectiveCallDuration,431,440,R,RedirectedCallIndicator,441,441,R,StartDateTime,442,458,N,ActingExtensionNumber,459,488,L,CalledNumberNode,489,493,R,CallingNumberNode,494,498,R,InitialDialledNumberNode,499,503,R,ActingExtensionNumberNode,504,508,R,TransitTrunkGroupIdentity,509,513,R,NodeTimeOffset,514,519,R,TimeDlt,520,525,R"

    Dim TicketStart As String = Chr(1) & Chr(0) & Chr(2) & Chr(0) & "ED5"
    ''' <summary>
    ''' Zero-based index of the first "ED" in a ticket row; the row is cut from there so field
    ''' offsets count from the ticket start.
    ''' </summary>
    Dim TicketSign As Integer
    ReadOnly FieldPositions As New Dictionary(Of String, Model.FixedText.Field)

    Public Sub New()
        MyBase.New()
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

    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Return featureType = PbxParserFeature.HeaderFields _
            OrElse featureType = PbxParserFeature.DualServiceProvidersParameter _
            OrElse MyBase.IsSupported(featureType)
    End Function

    ''' <summary>
    ''' Replaces the caches and buffer with empty ones of capacity 500, so pending transfer links
    ''' are dropped; _waitForSecondLine and _callItem are left as they are.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()
        _cdrFormat = ReadCdrFormat(Of AlcatelConfiguration)(New AlcatelConfiguration())
        _cache = New DictionaryCache(Of RecordCacheKey, CallItem)(500)
        _cacheTransit = New DictionaryCache(Of RecordCacheKey, CallItem)(500)
        _transitBuffer = New List(Of AlcatelOXETempData)(500)
    End Sub


    ''' <summary>
    ''' parameters(0) must exist; an empty array throws before any Case is tested.
    ''' </summary>
    Public Overrides Function CustomCommand(parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Alcatel OmniPCX Enterprise, OmniPCX 4400, OXE"
            Case "PREFERREDSOURCE"
                Return "FTP Server"
            Case Else
                Return MyBase.CustomCommand(parameters)

        End Select
    End Function

    ''' <summary>
    ''' Order matters: the first-row test runs before the second-row test, so a row whose columns
    ''' 1–8 start with FS is taken as a first row even while a second row is awaited.
    ''' </summary>
    Protected Overrides Sub ParseRow(ByVal row As String)
        If row.IsNullOrWhitespace Then Exit Sub
        ' AndAlso binds tighter than OrElse: either the whole pipe/numeric-subscriber test holds,
        ' or columns 1–8 start with FS.
        If row.StartsWith("|") AndAlso row.Length > 35 AndAlso row.Substring(9, 1) = "|" _
            AndAlso row.Substring(30, 1) <> "|" AndAlso IsNumeric(row.Substring(2, 7).Trim) OrElse row.Length >= 9 AndAlso StringExtension.IsLike(row.Substring(1, 8).Trim, "FS*") Then

            ParseFirstRowEnterprise(row)              'ENTERPRISE

        ElseIf _waitForSecondLine AndAlso row.StartsWith("|") AndAlso row.Length > 45 AndAlso row.Substring(45, 1) = "|" Then

            ParseSecondRowEntepriseExtended(row)      'ENTERPRISE

        ElseIf Not _waitForSecondLine AndAlso row.StartsWith("#") Then

            ParseFirstRowEnterpiseFields(row)

        ElseIf Not _waitForSecondLine AndAlso ((InStr(row, TicketStart) > 0) Or (InStr(row, "ED") > 0)) Then

            TicketSign = InStr(row, "ED") - 1
            ParseFirstRowEnterpiseFields(FieldDescription)
            row = row.Substring(TicketSign, row.Length - TicketSign)
            ParseDataRow(row)

        Else

            ' A row with TicketStart reaches this point only while a second row is awaited; it is
            ' parsed untrimmed with the current positions, and ParseDataRow replaces _callItem.
            If FieldPositions IsNot Nothing Then
                If InStr(row, TicketStart) <> 0 Then
                    ParseDataRow(row)
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Handles two first-row layouts, chosen by a pipe at index 26 when no second row is pending;
    ''' otherwise the short layout is used and saved at once.
    ''' </summary>
    Private Sub ParseFirstRowEnterprise(ByVal row As String)
        _callItem = DatabaseWriter.CreateCall
        _callItem.RawData = row

        ' Math.Min keeps the length at one or less, so a 26-character row yields "" and takes the
        ' Else branch.
        If Not _waitForSecondLine AndAlso row.Substring(26, Math.Min(1, row.Length - 26)) = "|" Then
            ' Columns 38–47 hold yyMMddHHmm of the call end. Example: "2403151230" with duration
            ' "00:02:05" gives 125 s, so CallDateTime becomes 12:27:55 on 2024-03-15.
            Dim callDateTime = New DateTime(2000 + CInt(row.Substring(38, 2)), CInt(row.Substring(40, 2)), CInt(row.Substring(42, 2)), CInt(row.Substring(44, 2)), CInt(row.Substring(46, 2)), 0)
            _callItem.Originator = row.Substring(1, 8).Trim()
            _callItem.CallDurationSeconds = CInt(TimeSpan.Parse(row.Substring(49, 9).Trim()).TotalSeconds)
            _callItem.CallDateTime = callDateTime.AddSeconds(-_callItem.CallDurationSeconds)
            _callItem.Terminator = "0"
            _callItem.Dialnumber = String.Empty

            ' The item is not saved here; ParseSecondRowEntepriseExtended completes and saves it.
            _waitForSecondLine = True
        Else
            ' This layout has only HH:mm at column 45, so the date is assumed to be today; "12:30"
            ' + ":00" parses as 12:30:00.
            Dim callDateTime = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day) + TimeSpan.Parse(row.Substring(45, 5) + ":00")
            _callItem.Originator = row.Substring(1, 8).Trim()
            _callItem.CallDurationSeconds = CInt(TimeSpan.Parse(row.Substring(51, 8).Trim()).TotalSeconds)
            _callItem.CallDateTime = callDateTime.AddSeconds(-_callItem.CallDurationSeconds)
            _callItem.Terminator = "0"
            _callItem.Dialnumber = row.Substring(24, 20).Trim()
            DatabaseWriter.Save(_callItem)

        End If

    End Sub

    ''' <summary>
    ''' Completes the pending item: sets direction from the call-type letter, rearranges parties,
    ''' then handles a transfer initiator in columns 1–8.
    ''' </summary>
    Private Sub ParseSecondRowEntepriseExtended(ByVal row As String)
        _waitForSecondLine = False
        _callItem.Dialnumber = row.Substring(10, 20).Trim()
        If _callItem.Dialnumber = "Incoming Call" Then _callItem.Dialnumber = String.Empty

        ' Val returns 0 for blank or non-numeric text, so a missing trunk field gives 0 rather
        ' than an exception.
        Dim trunkNode As Integer = CInt(Val(row.Substring(65, 4).Trim()))
        Dim trunkGroupIdentifier As Integer = CInt(Val(row.Substring(70, 5).Trim()))
        ' D means internal, blank means transit, E/F/J/K/M/N mean incoming, and any other letter
        ' means outgoing.
        Dim callType = row.Substring(78, 1).Trim()

        If callType = "D" Then
            _callItem.CallDirection = CallDirection.Internal
        ElseIf callType = String.Empty Then
            _callItem.CallDirection = CallDirection.Transit
        ElseIf callType = "E" OrElse callType = "F" OrElse callType = "J" OrElse callType = "K" OrElse callType = "M" OrElse callType = "N" Then
            _callItem.CallDirection = CallDirection.Incoming
        Else
            _callItem.CallDirection = CallDirection.Outgoing
        End If

        If _callItem.CallDurationSeconds = 0 Then _callItem.RecordType = RecordTypeEnum.NotAnswered

        ' For incoming calls the local station moves to Terminator, the trunk leg becomes
        ' Originator, and the dialled text becomes the caller ID.
        If _callItem.CallDirection = CallDirection.Incoming Then
            _callItem.Terminator = _callItem.Originator
            _callItem.Originator = ParserCommon.FormatTrunkLeg(trunkNode, trunkGroupIdentifier)
            _callItem.CLID = _callItem.Dialnumber
            _callItem.Dialnumber = String.Empty
        ElseIf _callItem.CallDirection = CallDirection.Internal Then
            _callItem.Terminator = _callItem.Dialnumber
            _callItem.Dialnumber = String.Empty
        ElseIf _callItem.CallDirection = CallDirection.Transit Then
            _callItem.Originator = ParserCommon.FormatTrunkLeg(_callItem.Originator, "0")
            _callItem.Terminator = ParserCommon.FormatTrunkLeg(trunkNode, trunkGroupIdentifier)
            ' GetRecordCacheKey fills no fields for Transit, so every transit item gets a key with
            ' default fields.
            If _cacheTransit(GetRecordCacheKey(_callItem)) Is Nothing Then
                _cacheTransit.AddOrRewrite(GetRecordCacheKey(_callItem), _callItem)
            End If

        Else
            _callItem.Terminator = ParserCommon.FormatTrunkLeg(trunkNode, trunkGroupIdentifier)
        End If


        ' A non-blank initiator marks a transfer. An FS* party is patched in place and then cached
        ' and saved below; otherwise the call is split into two saved records and not cached.
        Dim transferInitiator = row.Substring(1, 8).Trim()

        If Not StringExtension.IsNullOrWhitespace(transferInitiator) Then
            If (StringExtension.IsLike(_callItem.Originator, "FS*") _
                OrElse StringExtension.IsLike(_callItem.Terminator, "FS*")) Then
                'Single step transfer. This records describes the second part of the call. The FS* part references the caller of the first part.
                HandleTransitCall(_callItem, transferInitiator)
            Else
                Dim records = SplitCall(transferInitiator)

                ' records(1) is the clone, which keeps the original Incoming/Outgoing direction,
                ' so its key is filled; records(0) has become Internal.
                Dim firstPart = records(1)
                Dim firstPartParent As CallItem = _cache(GetRecordCacheKey(firstPart))

                If firstPartParent IsNot Nothing Then
                    records(0).ParentCallID = firstPartParent.ID
                    records(1).ParentCallID = firstPartParent.ID
                End If

                DatabaseWriter.Save(records(0))
                DatabaseWriter.Save(records(1))
                Exit Sub
            End If
        End If

        ' Caching before saving lets later transfer rows with a matching key link to this call by
        ' ID.
        _cache.AddOrRewrite(GetRecordCacheKey(_callItem), _callItem)
        DatabaseWriter.Save(_callItem)
    End Sub

    ''' <summary>
    ''' Puts the initiator on the station side (Terminator for incoming, Originator otherwise), then
    ''' looks up the parent with the updated key; the caller saves the item.
    ''' </summary>
    Private Sub HandleTransitCall(callItem As CallItem, transferInitiator As String)
        If callItem.CallDirection = CallDirection.Incoming Then
            callItem.Terminator = transferInitiator
        Else
            callItem.Originator = transferInitiator
        End If

        Dim parentCall = _cache(GetRecordCacheKey(callItem))
        If parentCall IsNot Nothing Then
            callItem.ParentCallID = parentCall.ID
        End If
    End Sub

    ''' <summary>
    ''' Returns the internal leg first and the external leg second. For directions other than
    ''' Incoming and Outgoing, both items are unchanged copies.
    ''' </summary>
    Private Function SplitCall(transferInitiator As String) As List(Of CallItem)
        'Duplicate the call itemto create a child-call
        Dim callItem2 = CType(DeepClone(_callItem), CallItem)

        ' This branch sets the direction to Internal, so the Outgoing branch below never also runs
        ' on the same item. Keep this order.
        If _callItem.CallDirection = CallDirection.Incoming Then
            _callItem.Originator = transferInitiator
            _callItem.CLID = String.Empty
            _callItem.CallDirection = CallDirection.Internal
            callItem2.Terminator = transferInitiator
        End If

        If _callItem.CallDirection = CallDirection.Outgoing Then
            _callItem.Terminator = _callItem.Originator
            _callItem.Originator = transferInitiator
            _callItem.Dialnumber = String.Empty
            _callItem.CallDirection = CallDirection.Internal

            ' When the flag is False, the external leg is charged to the transfer initiator
            ' instead of the original station.
            If _cdrFormat.TariffTransferOnActualSpeaker = False Then
                callItem2.Originator = transferInitiator
            End If


        End If

        Return New List(Of CallItem) From {_callItem, callItem2}
    End Function

    ''' <summary>
    ''' Reads groups of four; a count that is not a multiple of four throws on the index, and a
    ''' repeated name makes Add throw. Clearing first drops any earlier layout.
    ''' </summary>
    Private Sub ParseFirstRowEnterpiseFields(row As String)
        Dim fields = row.CsvSplit(","c)

        FieldPositions.Clear()

        For i = 0 To fields.Length - 1 Step 4
            Dim field As New Model.FixedText.Field
            field.Name = fields(i)
            field.StartPos = CInt(fields(i + 1)) - 1
            field.Length = CInt(fields(i + 2)) - CInt(fields(i + 1)) + 1

            FieldPositions.Add(field.Name, field)
        Next

        Dim debug As New StringBuilder
        For Each field In FieldPositions.Values
            debug.Append(field.Name.Trim + ",")
        Next
        Logger.Debug(debug.ToString)
    End Sub

    Private Sub ParseDataRow(row As String)
        ' More than five positions are required, so an empty or barely filled layout skips the row
        ' silently.
        If FieldPositions.Count > 5 Then

            ' The empty Catch keeps a failing debug dump from stopping the parse.
            Try
                Dim fieldDisplay As New StringBuilder
                For Each field In FieldPositions.Values
                    fieldDisplay.Append(GetField(row, field.Name, String.Empty).Trim + ",")
                Next
                Logger.Debug(fieldDisplay.ToString)
            Catch
            End Try

            _callItem = DatabaseWriter.CreateCall
            ' Unlike the other fields, a bad or blank StartDateTime throws here, because
            ' ParseExact failures are not caught.
            _callItem.CallDateTime = DateTime.ParseExact(GetField(row, "StartDateTime", ""),
                                                         _cdrFormat.DateFormat,
                                                         Globalization.CultureInfo.InvariantCulture)
            ' Val gives 0 for blank text, so missing waiting or duration fields mean 0 seconds.
            _callItem.RingTimeSeconds = CInt(Val(GetField(row, "WaitingDuration", "").Trim))

            If _cdrFormat.AdvanceDurationInfo Then
                _callItem.CallDurationSeconds = CInt(Val(GetField(row, "EffectiveCallDuration", "").Trim))
            Else
                _callItem.CallDurationSeconds = CInt(Val(GetField(row, "Duration", "").Trim))
            End If

            If _callItem.CallDurationSeconds = 0 Then _callItem.RecordType = RecordTypeEnum.NotAnswered

            ' A blank CallType makes CInt("") throw; unlisted codes give Unknown, and that case
            ' sets no parties below.
            Select Case CInt(GetField(row, "CallType", ""))
                Case 0, 1
                    _callItem.CallDirection = CallDirection.Outgoing
                Case 3, 14
                    _callItem.CallDirection = CallDirection.Internal
                Case 4, 5
                    _callItem.CallDirection = CallDirection.Incoming
                Case 6
                    _callItem.CallDirection = CallDirection.Outgoing
                Case 15     'transit
                    _callItem.CallDirection = CallDirection.Transit
                Case Else   'Other values
                    _callItem.CallDirection = CallDirection.Unknown
            End Select

            Dim originator = GetField(row, "ChargedNumber", "")
            Dim dnis = GetField(row, "CalledNumber", "")
            Dim clid = GetField(row, "CallingNumber", "")
            Dim userID = GetField(row, "ChargedUserName", "")
            Dim tgdn = GetField(row, "TrunkGroupIdentity", "")
            Dim tdn = GetField(row, "TrunkIdentity", "")
            Dim initialDialledDN = GetField(row, "InitialDialledNumber", "")

            Select Case _callItem.CallDirection
                Case CallDirection.Outgoing
                    _callItem.Originator = originator
                    _callItem.OriginatorAux = userID
                    _callItem.Dialnumber = dnis
                    _callItem.Terminator = ParserCommon.FormatTrunkLeg(tgdn, tdn)

                Case CallDirection.Incoming
                    _callItem.Originator = ParserCommon.FormatTrunkLeg(tgdn, tdn)
                    _callItem.CLID = dnis
                    _callItem.Terminator = originator
                    _callItem.TerminatorAux = userID
                    _callItem.DNIS = initialDialledDN

                Case CallDirection.Internal
                    _callItem.Originator = originator
                    _callItem.Terminator = dnis
                    _callItem.DNIS = initialDialledDN

                Case CallDirection.Transit
                    _callItem.CLID = originator
                    _callItem.Dialnumber = dnis
                    _callItem.Originator = ParserCommon.FormatTrunkLeg(tgdn, tdn)
                    _callItem.Terminator = ParserCommon.FormatTrunkLeg(tgdn, tdn)
            End Select

            ' A charged number starting with FS is a placeholder, so the real party is taken from
            ' InitialDialledNumber or CallingNumber.
            If originator.StartsWith("FS") Then
                If _callItem.CallDirection = CallDirection.Incoming Then
                    _callItem.Terminator = initialDialledDN
                ElseIf _callItem.CallDirection = CallDirection.Outgoing Then
                    _callItem.Originator = clid
                End If
            End If

            If GetField(row, "RedirectedCallIndicator", "") = "1" Then
                _callItem.RecordType = RecordTypeEnum.Transfer
            End If
            _callItem.AuthCode = GetField(row, "AccessCode", "").Trim

            If _transitBuffer.Count > 0 Then
                ' Example: a buffered parent starting at 10:00:00 and lasting 30 s moves a
                ' matching child to 10:00:30. Removing the entry lets each parent be matched only
                ' once.
                Dim parentCall = _transitBuffer.FirstOrDefault(Function(x) x.StartDateTime = _callItem.CallDateTime And x.CalledNumber = dnis)
                If parentCall IsNot Nothing Then
                    _callItem.ParentCallID = parentCall.ID
                    _callItem.CallDateTime = _callItem.CallDateTime.AddSeconds(parentCall.CallDurationSeconds)
                    _callItem.RecordType = RecordTypeEnum.Transfer
                    _transitBuffer.Remove(parentCall)
                End If
            End If

            DatabaseWriter.Save(_callItem)

            ' Linked children are buffered too, using their shifted start time, so a chain of
            ' transfers can link step by step; the ID is read after Save.
            If _callItem.RecordType = RecordTypeEnum.Transfer Then
                _transitBuffer.Add(New AlcatelOXETempData With {.ID = _callItem.ID,
                                   .StartDateTime = _callItem.CallDateTime,
                                   .CalledNumber = dnis,
                                   .AddedDate = Date.Now,
                                   .CallDurationSeconds = _callItem.CallDurationSeconds})
            End If

            ' Age is measured from when an entry was added, by wall clock, not from the call time.
            _transitBuffer.RemoveAll(Function(x) x.AddedDate < Date.Now.AddHours(-8))
        End If

    End Sub

    ''' <summary>
    ''' Any failure, including an unknown name or a row too short for the field, returns
    ''' DefaultValue.
    ''' </summary>
    Private Function GetField(Row As String, FieldName As String, Optional ByVal DefaultValue As String = "") As String
        Try
            Dim FieldPosition = FieldPositions(FieldName)
            Return Row.Substring(FieldPosition.StartPos, FieldPosition.Length).Trim

        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function
    ''' <summary>
    ''' XmlSerializer copies only public read/write members and needs a public parameterless
    ''' constructor, so other CallItem state is not cloned.
    ''' </summary>
    Private Shared Function DeepClone(ByVal original As Object) As Object
        'Create an XML serializer (BinaryFormatter is gone from .NET 9 on)
        Dim formatter As New Xml.Serialization.XmlSerializer(original.GetType())

        'Create a memory stream
        Dim stream As New System.IO.MemoryStream()

        'Serialize the object to the stream
        formatter.Serialize(stream, original)

        'Reset the stream internal position
        stream.Position = 0

        'Deserialize stream to a new object
        Return formatter.Deserialize(stream)
    End Function

    ''' <summary>
    ''' Builds a key from raw rows: subscriber from first-row columns 1–8, called number from
    ''' second-row columns 10–29, and trunk node from columns 65–68.
    ''' </summary>
    Private Overloads Function GetRecordCacheKey(firstRow As String, secondRow As String) As RecordCacheKey
        Return New RecordCacheKey With {
            .Subscriber = firstRow.Substring(1, 8).Trim,
            .CalledNumber = secondRow.Substring(10, 20).Trim,
            .TGN = secondRow.Substring(65, 4).Trim()
        }
    End Function

    ''' <summary>
    ''' Returns the RecordCache for the specified callItem
    ''' The TerminatorNumber like FS*.. (used with single step transfer) is not handled here, neither service codes
    ''' </summary>
    Private Overloads Function GetRecordCacheKey(callItem As CallItem) As RecordCacheKey
        ' Outgoing keys use the station, dialled number and trunk leg; incoming keys use the
        ' station, caller ID and trunk leg. Other directions leave the fields at their defaults.
        Dim cacheKey As New RecordCacheKey

        If callItem.CallDirection = CallDirection.Outgoing Then
            cacheKey.Subscriber = callItem.Originator
            cacheKey.CalledNumber = callItem.Dialnumber
            cacheKey.TGN = callItem.Terminator
        ElseIf callItem.CallDirection = CallDirection.Incoming Then
            cacheKey.Subscriber = callItem.Terminator
            cacheKey.CalledNumber = callItem.CLID
            cacheKey.TGN = callItem.Originator
        End If

        Return cacheKey
    End Function

End Class
