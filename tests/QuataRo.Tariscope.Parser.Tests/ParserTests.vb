Imports System.IO
Imports System.Text
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL

Public Class ParserTests

    <Fact>
    Public Sub AvayaDefinity_ReadsTheDefaultLayout_AndReportsAShortRow()
        ' Prepare connects the parser to the local test server and replaces its writer with one
        ' that keeps calls in memory; Errors collects every ParseError.
        Dim p As New ParserAvayaDefinity()
        Dim writer = Prepare(p)
        Dim errs = Errors(p)
        ' Call end 10:30 on 03/15/24, 2 min 5 tenths (150 s), extension 2001 out on trunk 1 channel 2.
        Dim row = FixedRow(0, "1030", 4, "0025", 8, "A", 9, "9", 13, "0001", 17, "5551234", 35, "2001", 75, "002", 87, "031524")

        ' Both lines arrive in one block: the full row becomes a call, and "AB" is too short for
        ' the layout, so it is reported with its raw text as Block.
        Feed(p, row & vbCrLf & "AB" & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        ' The printed time is the end of the call: 10:30 minus 150 s gives a start of 10:27:30,
        ' and the date comes from MMDDYY 031524.
        Assert.Equal(New Date(2024, 3, 15, 10, 27, 30), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal(CallDirection.Outgoing, c.CallDirection)
        Assert.Equal("2001", c.Originator)
        ' Trunk 0001 and channel 002 give the terminator L001002, L followed by the two numbers
        ' padded to three digits each.
        Assert.Equal("L001002", c.Terminator)
        Assert.Equal("5551234", c.Dialnumber)
        Assert.Equal("AB", Assert.Single(errs).Block)
    End Sub

    <Fact>
    Public Sub Hipath4000_IncomingRowTakesTheTrunkAsOriginator_AndReportsABadDate()
        Dim p As New ParserHipath4000()
        Dim writer = Prepare(p)
        Dim errs = Errors(p)
        Dim row = FixedRow(0, "15.03.24", 9, "10:00:00", 18, "00:02:30", 27, "I", 34, "5551234", 47, "2001", 68, "1", 73, "2")
        Dim bad = FixedRow(0, "99.99.99", 9, "10:00:00", 18, "00:02:30", 27, "I", 34, "5551234", 47, "2001")

        ' The second row differs only in the impossible date 99.99.99; it must give exactly one
        ' error and no saved call.
        Feed(p, row & vbCrLf & bad & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        ' In this layout the printed time is the start, so 10:00:00 is kept as it is, with no
        ' duration taken off.
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 0), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal(CallDirection.Incoming, c.CallDirection)
        ' On an incoming row the trunk (1, 2 gives L001002) becomes the originator, the extension
        ' becomes the terminator, and the outside number goes to CLID, not Dialnumber.
        Assert.Equal("L001002", c.Originator)
        Assert.Equal("2001", c.Terminator)
        Assert.Equal("5551234", c.CLID)
        Assert.Single(errs)
    End Sub

    <Fact>
    Public Sub Alcatel_OneRowLayoutIsSavedWithItsStartBeforeThePrintedTime_AndAShortRowIsSkipped()
        Dim p As New ParserAlcatel()
        Dim writer = Prepare(p)
        Dim errs = Errors(p)
        ' Extension 2001 dialled 5551234; the call ended at 10:30 and lasted 2 min 30 s.
        Dim row = FixedRow(0, "|2001", 9, "|", 24, "5551234", 45, "10:30", 51, "00:02:30")

        ' The short line "AB" is dropped silently here, unlike the Avaya Definity parser, so errs
        ' stays empty.
        Feed(p, row & vbCrLf & "AB" & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        ' The row has no date column, so the call is dated today: printed 10:30 minus 2:30 gives
        ' 10:27:30.
        Assert.Equal(Date.Today.Add(New TimeSpan(10, 27, 30)), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal("2001", c.Originator)
        Assert.Equal("5551234", c.Dialnumber)
        Assert.Empty(errs)
    End Sub

    <Fact>
    Public Sub Val_TakesThePointAsDecimalSeparatorInEveryCulture()
        Dim saved = Globalization.CultureInfo.CurrentCulture
        ' de-DE uses a comma as its decimal separator, so a culture-bound parse of "2.5" would not
        ' give 2.5.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(2.5, Parser.Extensions.Val("2.5"))
            Assert.Equal(2.5, Parser.Extensions.Val(CObj("2.5")))
            ' A lone point has no digits and gives 0 instead of throwing.
            Assert.Equal(0, Parser.Extensions.Val("."))
        Finally
            Globalization.CultureInfo.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub OpenScape_V3RowGivesAnIncomingCallThatStartedBeforeThePrintedTime_AndReportsABadOrigin()
        Dim p As New ParserOpenScape()
        Dim writer = Prepare(p)
        Dim errs = Errors(p)

        ' The rows are comma-separated: date, time, the trunk 5 (which becomes L000005), extension
        ' 2001, ring 00:00:10, duration 00:02:30 and caller 5551234; the only difference is the
        ' ninth field, 1 in the first row and x in the second.
        Feed(p, "2024-03-15,10:05:00,5,2001,00:00:10,00:02:30,5551234,,1,,,," & vbCrLf &
                "2024-03-15,10:05:00,5,2001,00:00:10,00:02:30,5551234,,x,,,," & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        ' 10:05:00 minus the 150 s duration gives 10:02:30; the 10 s ring time is not taken off
        ' the start.
        Assert.Equal(New Date(2024, 3, 15, 10, 2, 30), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal(10, c.RingTimeSeconds)
        Assert.Equal(CallDirection.Incoming, c.CallDirection)
        Assert.Equal("L000005", c.Originator)
        Assert.Equal("2001", c.Terminator)
        Assert.Equal("5551234", c.CLID)
        Assert.Single(errs)
    End Sub

    <Fact>
    Public Sub CiscoIos_SyslogLegsOfOneConnectionMakeOneCall()
        Dim p As New ParserCiscoIOS()
        Dim writer As New RecordingCallsController(p)
        p.DatabaseWriter = writer
        ' The equipment setup reads the details table schema, so its state is set here directly.
        SetField(p, "_equipmentId", 1)
        SetField(p, "_internalBuffer", New StringBuilder())
        SetField(p, "_cdrFormat", New CiscoIOSConfiguration With {.UseDnPlanes = True})
        ' The plan covers 100 to 9999, which includes 2001 but not 5551234.
        p.EquipmentNumberingPlan = New List(Of DNRange) From {New DNRange With {.FromDN = 100, .ToDN = 9999}}
        ' SyslogBufferManager is not public, so it is created by reflection with a folder under
        ' the temp path and the file name dump.cdr.
        Dim bufferType = GetType(ParserCiscoIOS).Assembly.GetType("QuataRo.Tariscope.Parser.SyslogBufferManager")
        SetField(p, "_syslogBufferManager", Activator.CreateInstance(bufferType, Path.Combine(Path.GetTempPath(), "parser-tests"), "dump.cdr"))
        ' In the template, {0} is the leg type, {1} the peer address and {2} the call origin; both
        ' legs share one ConnectionId.
        Dim leg = "Mar 15 10:02:35: %VOIPAAA-5-VOIP_CALL_HISTORY: CallLegType {0}, ConnectionId 1A2B3C4D 11112222 33334444 55556666, " &
                  "SetupTime 10:00:00.000 UTC Fri Mar 15 2024, PeerAddress {1}, PeerSubAddress , DisconnectCause 10  , " &
                  "DisconnectText normal call clearing (16), ConnectTime 10:00:05.000 UTC Fri Mar 15 2024, " &
                  "DisconnectTime 10:02:35.000 UTC Fri Mar 15 2024, CallOrigin {2}, ChargedUnits 0, InfoType 2"

        Feed(p, String.Format(leg, 1, "5551234", 1) & vbCrLf)
        ' One leg on its own saves nothing; the call is kept until the second leg with the same
        ' ConnectionId arrives.
        Assert.Empty(writer.Saved)
        Feed(p, String.Format(leg, 2, "2001", 2) & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        ' SetupTime is printed in UTC and stored in local time, so the expected value is converted
        ' the same way.
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 0, DateTimeKind.Utc).ToLocalTime(), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        ' Setup at 10:00:00 and connect at 10:00:05 give 5 s of ring time; connect to disconnect
        ' at 10:02:35 gives the 150 s duration.
        Assert.Equal(5, c.RingTimeSeconds)
        Assert.Equal(CallDirection.Incoming, c.CallDirection)
        Assert.Equal("5551234", c.Originator)
        Assert.Equal("2001", c.Terminator)
        Assert.Equal(EnumTerminateReason.NormalCallClearing, c.TerminateReason)
    End Sub

    <Fact>
    Public Sub AlcatelOffice_XmlBlockGivesOneCall_AndARepeatedChecksumIsSkipped()
        Dim p As New ParserAlcatelOffice()
        Dim writer As New RecordingCallsController(p)
        p.DatabaseWriter = writer
        ' The equipment setup loads the numbering plan through a stored procedure; the XML path
        ' needs only the text buffer.
        SetField(p, "_internalBuffer", New StringBuilder())
        Dim block = "<CallAccounting>" & vbCrLf &
                    "<Checksum>1A2B</Checksum>" & vbCrLf &
                    "<Date>2024-03-15</Date>" & vbCrLf &
                    "<Time>10:00:00</Time>" & vbCrLf &
                    "<CallDuration>00:02:30</CallDuration>" & vbCrLf &
                    "<CommunicationType>Incoming</CommunicationType>" & vbCrLf &
                    "<ChargedUserID>2001</ChargedUserID>" & vbCrLf &
                    "<TrunkID>3</TrunkID>" & vbCrLf &
                    "<DialledNumber>5551234</DialledNumber>" & vbCrLf &
                    "<RingingDuration>00:00:10</RingingDuration>" & vbCrLf &
                    "</CallAccounting>" & vbCrLf

        ' The block is fed twice after an XML declaration; the second copy has the same Checksum
        ' 1A2B and is skipped, so only one call is saved.
        Feed(p, "<?xml version=""1.0""?>" & vbCrLf & block & block)

        Dim c = Assert.Single(writer.Saved)
        ' Date and Time give the start directly; nothing is subtracted from them.
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 0), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal(10, c.RingTimeSeconds)
        Assert.Equal(CallDirection.Incoming, c.CallDirection)
        ' TrunkID 3 becomes the originator L000003, ChargedUserID becomes the terminator, and
        ' DialledNumber becomes the CLID of this incoming call.
        Assert.Equal("L000003", c.Originator)
        Assert.Equal("2001", c.Terminator)
        Assert.Equal("5551234", c.CLID)
    End Sub

    ' The equipment setup reads the details table schema, so the parser's state is set here directly.
    Private Shared Function PrepareMeridian(p As ParserAvayaMeridian) As RecordingCallsController
        Dim writer As New RecordingCallsController(p)
        p.DatabaseWriter = writer
        SetField(p, "_internalBuffer", New StringBuilder())
        ' With SkipDRecords set and SaveAllFields cleared, the parser behaves as it would with the
        ' configuration the tests need.
        SetField(p, "_cdrFormat", New MeridianConfiguration With {.SaveAllFields = False, .SkipDRecords = True})
        ' Authorization and ProjectCodes are each set to a new instance of their declared field
        ' type, made by reflection with its parameterless constructor, instead of being left as
        ' Nothing.
        For Each codes In {"Authorization", "ProjectCodes"}
            SetField(p, codes, Activator.CreateInstance(GetType(ParserAvayaMeridian).GetField(codes, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).FieldType))
        Next
        ' The records print only MM/DD, so SETYEAR supplies the year: 03/15 becomes 15 March 2024.
        p.CustomCommand({"SETYEAR", "2024"})
        Return writer
    End Function

    <Fact>
    Public Sub AvayaMeridian_ThreeRowRecordGivesOneCallFromTheExtensionToTheTrunk()
        Dim p As New ParserAvayaMeridian()
        Dim writer = PrepareMeridian(p)

        ' N record, first row: sequence 001, originator DN2001, terminator trunk T001002, date,
        ' start time, duration and dialled digits at fixed columns.
        Feed(p, FixedRow(0, "N", 2, "001", 6, "00", 9, "DN2001", 17, "T001002", 25, "03/15", 31, "10:00", 37, "00:02:30", 46, "5551234") & vbCrLf)
        Feed(p, "         00001 000000" & vbCrLf)
        ' The record is still open after its second row, so nothing has been saved yet.
        Assert.Empty(writer.Saved)
        ' A row starting " & " ends the record and saves the call; " & 0:10" gives the 10 s ring
        ' time.
        Feed(p, FixedRow(0, " & 0:10", 39, "000") & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 0), c.CallDateTime)
        Assert.Equal(150, c.CallDurationSeconds)
        Assert.Equal(10, c.RingTimeSeconds)
        Assert.Equal("2001", c.Originator)
        ' The trunk T001002 is stored as L001002.
        Assert.Equal("L001002", c.Terminator)
        Assert.Equal("5551234", c.Dialnumber)
    End Sub

    <Fact>
    Public Sub AvayaMeridian_AnERecordBetweenTwoExtensionsLeavesNothingToTheNextCall()
        Dim p As New ParserAvayaMeridian()
        Dim writer = PrepareMeridian(p)

        ' An E record between extensions 2001 and 2002 with a calling number is not saved.
        Feed(p, FixedRow(0, "E", 2, "001", 6, "00", 9, "DN2001", 17, "DN2002", 25, "03/15", 31, "09:50", 37, "00:01:00") & vbCrLf)
        Feed(p, FixedRow(9, "001", 17, "002", 24, "5559876XXXXXXXXX") & vbCrLf)
        Feed(p, FixedRow(0, " & 0:05", 39, "000") & vbCrLf)
        ' The next N record follows the unsaved E record; its empty CLID shows that the E record's
        ' calling number 5559876 was not carried over.
        Feed(p, FixedRow(0, "N", 2, "002", 6, "00", 9, "DN2001", 17, "T001002", 25, "03/15", 31, "10:00", 37, "00:02:30", 46, "5551234") & vbCrLf)
        Feed(p, "         00001 000000" & vbCrLf)
        Feed(p, FixedRow(0, " & 0:10", 39, "000") & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        Assert.Equal("2001", c.Originator)
        Assert.Equal("L001002", c.Terminator)
        Assert.Equal("5551234", c.Dialnumber)
        Assert.Equal("", c.CLID)
    End Sub

    <Fact>
    Public Sub AvayaMeridian_ASecondAuthorisationCodeForTheSamePairGoesToTheNextCall()
        Dim p As New ParserAvayaMeridian()
        Dim writer = PrepareMeridian(p)

        ' Single-row records: two codes for 2001 to trunk 1/2 before its call.
        Feed(p, FixedRow(0, "A", 2, "001", 6, "00", 9, "DN2001", 17, "T001002", 25, "03/15", 31, "09:59", 37, "11112222") & vbCrLf)
        Feed(p, FixedRow(0, "A", 2, "002", 6, "00", 9, "DN2001", 17, "T001002", 25, "03/15", 31, "10:00", 37, "33334444") & vbCrLf)
        ' This single-row N record is saved without continuation rows, and it carries the later
        ' code, 33334444.
        Feed(p, FixedRow(0, "N", 2, "003", 6, "00", 9, "DN2001", 17, "T001002", 25, "03/15", 31, "10:00", 37, "00:02:30", 46, "5551234") & vbCrLf)

        Dim c = Assert.Single(writer.Saved)
        Assert.Equal("5551234", c.Dialnumber)
        Assert.Equal("33334444", c.AuthCode)
    End Sub

    <Fact>
    Public Sub AvayaMeridian_DigitTypeCGivesTheCallingNumber()
        Dim p As New ParserAvayaMeridian()
        Dim writer = PrepareMeridian(p)

        ' The trunk is printed first and the extension second; digits prefixed with "C " are the
        ' calling number, so they go to CLID and Dialnumber stays empty.
        Feed(p, FixedRow(0, "N", 2, "001", 6, "00", 9, "T001002", 17, "DN2001", 25, "03/15", 31, "10:00", 37, "00:02:30", 46, "C 5551234") & vbCrLf)
        Feed(p, "         00001 000000" & vbCrLf)
        Feed(p, FixedRow(0, " & 0:10", 39, "000") & vbCrLf)

        ' The same call in the shifted layout, with an empty aux ID column.
        Feed(p, FixedRow(0, "N", 2, "002", 6, "00", 9, "T001002", 17, "DN2001", 37, "03/15", 43, "10:05", 49, "00:02:30", 58, "C 5551234") & vbCrLf)
        Feed(p, "         00001 000000" & vbCrLf)
        Feed(p, FixedRow(0, " & 0:10", 39, "000") & vbCrLf)

        Assert.Equal(2, writer.Saved.Count)
        For Each c In writer.Saved
            Assert.Equal({"L001002", "2001", "", "5551234"}, {c.Originator, c.Terminator, c.Dialnumber, c.CLID})
        Next
    End Sub

    <Fact>
    Public Sub Panasonic_TwoOutgoingCallsOfTheSameDurationAreSavedApart_AndTheTwoTrunkLegsOfATransitCallMakeOne()
        Dim p As New ParserPanasonic()
        Dim writer = Prepare(p)

        ' Calls from 101 on trunk 01 and 102 on trunk 02 both last 00:00'00"; then trunk lines T01
        ' and T02 at the same minute both last 1'30", and T02's number is marked <I>.
        Feed(p, "15/03/24 10:00AM 101 01 5551234 00:00'00""" & vbCrLf &
                "15/03/24 10:05AM 102 02 5559876 00:00'00""" & vbCrLf &
                "15/03/24 10:10AM T01 5551234 00:01'30""" & vbCrLf &
                "15/03/24 10:10AM T02 <I>5559876 00:01'30""" & vbCrLf)

        ' Three calls are saved: the two equal-duration outgoing calls stay separate, and the two
        ' trunk legs merge into one.
        Assert.Equal(3, writer.Saved.Count)
        Assert.Equal({"101", "L000001", "5551234"}, {writer.Saved(0).Originator, writer.Saved(0).Terminator, writer.Saved(0).Dialnumber})
        Assert.Equal({"102", "L000002", "5559876"}, {writer.Saved(1).Originator, writer.Saved(1).Terminator, writer.Saved(1).Dialnumber})
        ' In the merged call, Dialnumber comes from the T01 line and CLID from the number marked
        ' <I> on T02.
        Assert.Equal({"L002000", "L001234", "5551234", "5559876"}, {writer.Saved(2).Originator, writer.Saved(2).Terminator, writer.Saved(2).Dialnumber, writer.Saved(2).CLID})
    End Sub

    <Fact>
    Public Sub ParserAuto_KeepsTheCandidateThatRecognisesTheRecords()
        Dim openScape As New ParserOpenScape()
        Prepare(openScape)
        Dim hipath As New ParserHipath4000()
        Prepare(hipath)
        Dim auto As New ParserAuto()
        ' The candidates of a real equipment change would all read their settings from the
        ' database; two prepared ones stand in for them, wired as OnEquipmentChanged wires them.
        SetField(auto, "_parsers", New List(Of ParserBase) From {openScape, hipath})
        ' Parser_NewCall is private, so a delegate bound to auto is created by reflection and
        ' added to each candidate's NewCall.
        Dim onNewCall = GetType(ParserAuto).GetMethod("Parser_NewCall", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each candidate As ParserBase In {openScape, hipath}
            AddHandler candidate.NewCall, CType([Delegate].CreateDelegate(GetType(iPBXModule.NewCallEventHandler), auto, onNewCall), iPBXModule.NewCallEventHandler)
        Next
        Dim detected As ParserBase = Nothing
        AddHandler auto.ParserDetected, Sub(s, e) detected = e.Parser
        Dim forwarded As Integer
        AddHandler auto.NewCall, Sub(s, e) forwarded += 1

        ' The row uses the Hipath fixed-width layout, not OpenScape's comma-separated form.
        Feed(auto, FixedRow(0, "15.03.24", 9, "10:00:00", 18, "00:02:30", 27, "S", 34, "2002", 47, "2001") & vbCrLf)

        Assert.Same(hipath, detected)
        ' The one call that hipath saved is passed on through auto's own NewCall exactly once.
        Assert.Equal(1, forwarded)
    End Sub

    <Fact>
    Public Sub ParsersFactory_LoadsThePlugInsBesideIt()
        ' GetParsers is expected to include parsers from the plug-in assemblies as well as
        ' ParserAuto; they are compared by PBXName.
        Dim names = ParsersFactory.GetParsers().Select(Function(x) x.PBXName).ToList()

        Assert.Contains("Cisco IOS VoIP", names)   ' Visual Basic plug-in
        Assert.Contains("Cisco PGW 2200", names)   ' C# plug-in
        Assert.Contains(ParserAuto.PBX_NAME, names)
        ' GetParser looks up the parser by its PBX name; the check compares the full type name of
        ' the returned instance.
        Assert.Equal(GetType(ParserHipath4000).FullName, ParsersFactory.GetParser("Siemens Hipath 4000").GetType().FullName)
    End Sub

End Class
