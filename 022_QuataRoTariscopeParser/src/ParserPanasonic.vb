' Reads Panasonic printer lines and builds CallItem records. Each token is classified by its
' shape: date, time, ring time, duration, extension or trunk leg, incoming or DID mark, dialed
' digits, or status code. Flags set by earlier tokens change how later tokens are read. Once the
' line has been walked, the resulting direction decides how the legs and numbers are mapped onto
' Originator, Terminator, CLID and Dialnumber. _recordsCache holds two kinds of keys: hashed
' durations for pairing Transit records, and external leg names that point Transfer records at a
' parent call. OnEquipmentChanged creates the cache and the format, so it must run before
' ParseRow.
Option Compare Text

Imports QuataRo.Shared
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DatabaseModel
Imports QuataRo.Tariscope.DatabaseModel.Controllers
Imports System.Globalization
Imports VBExtensions = QuataRo.Shared.Extensions.Extensions

''' <summary>
''' Parses space-separated printer lines one token at a time. Records of the Transit direction are
''' paired through _recordsCache before they are saved.
''' </summary>
Public Class ParserPanasonic
    Inherits ParserTextStream

    Private Const PBX_NAME As String = "Panasonic KX-xxx"
    ''' <summary>
    ''' Only DateFormat is read from this configuration. The default is "dd/MM/yy".
    ''' </summary>
    Private _cdrFormat As AlcatelConfiguration
    ''' <summary>
    ''' Holds two kinds of key. Hashed duration keys hold unpaired Transit records, and external leg
    ''' names hold the latest Regular call on that leg.
    ''' </summary>
    Private _recordsCache As Dictionary(Of String, CallItem)

    ''' <summary>
    ''' Starts a DID token. The text between this mark and the incoming mark becomes the DNIS.
    ''' </summary>
    Private Const CDR_DID_MARK As String = "<D>"
    Private Const CDR_INCOMING_MARK As String = "<I>"

    Private Const RECORD_CD_TRANSFER As String = "TR"
    Private Const RECORD_CD_NOTANSWERED As String = "NA"

    ''' <summary>
    ''' Both spellings count as the incoming mark. Option Compare Text makes the "=" tests on them
    ''' ignore case.
    ''' </summary>
    Private Const RECORD_INCOMING1 As String = "<INCOMING>"
    Private Const RECORD_INCOMING2 As String = "incoming"

    ''' <summary>
    ''' Leaves the cache and the format unset until OnEquipmentChanged runs.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal ConnectionString As String)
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
        Select Case featureType
            Case PbxParserFeature.TranslatePBXCompatibility,
                PbxParserFeature.ResetRecordsCacheOnNewLinkDetected,
                PbxParserFeature.ImportCallFromExporterSBC
                Return True

            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()
        ' Each equipment change starts an empty cache, so unpaired Transit records and leg entries
        ' from the previous link are dropped.
        _recordsCache = New Dictionary(Of String, CallItem)
        _cdrFormat = ReadCdrFormat(Of AlcatelConfiguration)(New AlcatelConfiguration() With {.DateFormat = "dd/MM/yy"})
    End Sub

    Public Overrides Function CustomCommand(ByVal parameters() As String) As Object
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Panasonic KX-TD, KX-TDA"
            Case "PREFERREDSOURCE"
                Return "Serial port"
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    Protected Overrides Sub ParseRow(ByVal CallString As String)
        Dim fields() As String

        ' Removes NUL characters and collapses runs of spaces, so Split gives no empty tokens. An
        ' empty token can appear later only when a number after an incoming mark has already been
        ' used.
        CallString = CallString.Replace(Convert.ToChar(0), String.Empty)
        While CallString.Contains("  ")
            CallString = CallString.Replace("  ", " ")
        End While
        CallString = CallString.Trim()

        fields = CallString.Split(" ")
        ' Lines with fewer than four tokens, or whose first token is not shaped like a date, are
        ' ignored.
        If fields.Length < 4 Then Return
        If Not fields(0).IsLike("*#/*#/*#") Then Return

        Dim CallItem As CallItem = DatabaseWriter.CreateCall
        Dim Leg1 As String = String.Empty
        Dim Leg2 As String = String.Empty
        Dim CalledNumber As String = String.Empty
        Dim AlternateCalledNr As String = String.Empty
        Dim AuthCode As String = String.Empty
        Dim IncomingInfo As Boolean = False
        For i As Integer = 0 To CInt(fields.Length - 1)
            Dim f As String = fields(i)
            If f.IsNullOrEmpty Then Continue For

            ' A one-digit first part of a date gets a leading "0" so it fits the two-digit
            ' DateFormat.
            If f.IsLike("##/##/##") Then
                CallItem.CallDateTime = DateTime.ParseExact(f, _cdrFormat.DateFormat, CultureInfo.InvariantCulture)
            ElseIf f.IsLike("#/##/##") Then
                CallItem.CallDateTime = DateTime.ParseExact("0" & f, _cdrFormat.DateFormat, CultureInfo.InvariantCulture)
            ElseIf f.IsLike("##:##[AP]M") OrElse f.IsLike("##:##") OrElse f.IsLike("#:##[AP]M") OrElse f.IsLike("[*]##:##[AP]M") Then
                Dim t As Date = f.TimeValue
                CallItem.CallDateTime = CallItem.CallDateTime.Add(t.TimeOfDay)
            ElseIf f.IsLike("#'##") Then
                CallItem.RingTimeSeconds = ("00:" & f.Replace("'", ":")).TimeValue.TimeOfDay.TotalSeconds
                CallItem.CallDateTime = CallItem.CallDateTime.AddSeconds(-CallItem.RingTimeSeconds)
            ElseIf f.IsLike("#") AndAlso CallItem.CallDateTime > Nothing AndAlso Leg1 = String.Empty Then
                Continue For
            ElseIf f.IsLike("##:##'##") OrElse f.IsLike("##:##'##""") Then
                CallItem.CallDurationSeconds = f.Replace("'", ":").Replace("""", "").TimeValue.TimeOfDay.TotalSeconds
                CallItem.CallDateTime = CallItem.CallDateTime.AddSeconds(-CallItem.CallDurationSeconds)
                IncomingInfo = True
            ElseIf f.IsLike("E#*") Then
                If Leg1.IsNullOrEmpty Then
                    Leg1 = f.Substring(1)
                Else
                    CallItem.CallDirection = CallDirection.Internal
                    Leg2 = f.Substring(1)
                End If
            ElseIf f.IsLike("T#*") Then
                If Leg1.IsNullOrEmpty Then
                    CallItem.CallDirection = CallDirection.Transit
                    Leg1 = f.Substring(1)
                Else
                    Leg2 = f.Substring(1)
                End If
            ElseIf f.IsLike("[*]#*") AndAlso Leg1.IsNullOrEmpty Then
                Leg1 = f
            ElseIf f.IsNumeric AndAlso Leg1.IsNullOrEmpty Then
                Leg1 = f
            ElseIf f.IsNumeric AndAlso f.Length = 2 AndAlso Leg2.IsNullOrEmpty Then
                Leg2 = f
            ElseIf f.IsLike("<I>*") OrElse f = RECORD_INCOMING1 OrElse f.IsLike("<D>*") OrElse f.IsLike("*<I>") OrElse f = RECORD_INCOMING2 Then
                ' A "T" leg seen before the incoming mark swaps the two legs and keeps the
                ' direction Transit.
                If CallItem.CallDirection = CallDirection.Transit Then
                    Dim t As String = Leg1
                    Leg1 = Leg2
                    Leg2 = t
                Else
                    CallItem.CallDirection = CallDirection.Incoming
                End If
                ' For a DID token, the part before the incoming mark becomes the DNIS, and the
                ' remainder is handled like any other incoming token.
                If f.StartsWith(CDR_DID_MARK) Then
                    f = f.SubstringFrom(CDR_DID_MARK)
                    CallItem.DNIS = f.SubstringUntil(CDR_INCOMING_MARK)
                    f = f.SubstringFrom(CDR_INCOMING_MARK)
                End If
                ' For a bare incoming mark, the next token, if numeric, is the calling number.
                ' That token is then blanked so the loop skips it. Otherwise the mark is stripped
                ' from the token and a numeric remainder is used.
                If CalledNumber.IsNullOrEmpty AndAlso (f = RECORD_INCOMING1 OrElse f = CDR_INCOMING_MARK) Then
                    If i + 1 < fields.Length AndAlso fields(i + 1).IsNumeric Then
                        CalledNumber = fields(i + 1)
                        fields(i + 1) = String.Empty
                    End If
                Else
                    f = f.Replace(CDR_INCOMING_MARK, String.Empty)
                    If f.IsNumeric Then
                        CalledNumber = f
                    End If
                End If

                IncomingInfo = True
            ElseIf f.IsLike("EXT#*") Then
                ' An "EXT" token makes the call Internal, and its digits become the called number.
                CallItem.CallDirection = CallDirection.Internal
                f = f.SubstringFrom("EXT")
                If f.IsNumeric Then
                    CalledNumber = f
                End If
            ElseIf Not IncomingInfo _
                   AndAlso
                   f.Replace("P", String.Empty) _
                         .Replace("+", String.Empty) _
                         .Replace("-", String.Empty) _
                         .Replace("C", String.Empty) _
                         .Replace("#", String.Empty) _
                         .Replace("*", String.Empty).IsNumeric Then
                ' Before any duration or incoming mark, dialing symbols are removed: "P0-123#"
                ' gives "0123". The first such value is also kept in AlternateCalledNr, and later
                ' ones only replace CalledNumber.
                CalledNumber = f.Replace("P", String.Empty) _
                         .Replace("+", String.Empty) _
                         .Replace("-", String.Empty) _
                         .Replace("C", String.Empty) _
                         .Replace("#", String.Empty) _
                         .Replace("*", String.Empty)
                AlternateCalledNr = If(AlternateCalledNr.IsNullOrWhitespace, CalledNumber, AlternateCalledNr)
            ElseIf f.IsNumeric AndAlso IncomingInfo Then
                ' After a duration or incoming mark, a numeric token goes to the item's AuthCode.
                CallItem.AuthCode = f
            ElseIf f = RECORD_CD_NOTANSWERED Then
                CallItem.RecordType = RecordTypeEnum.NotAnswered
                CallItem.TerminateReason = EnumTerminateReason.NoAnswerUserAlterted
            ElseIf f = RECORD_CD_TRANSFER Then
                CallItem.RecordType = RecordTypeEnum.Transfer
            ElseIf f = "RC" OrElse f = "AN" OrElse f = "D0" Then
                ' DO NOTHING
            Else
                ' An unrecognized token that contains "D" is kept locally. In the default
                ' direction branch it replaces CalledNumber as the Dialnumber.
                If f.IsLike("*D*") Then
                    AuthCode = f
                Else
                    Logger.Debug("Unknown field detected")
                End If
            End If
        Next

        ' A line that never set a date keeps the default year, which is below 2000, so the line is
        ' dropped. A date before 2000 is dropped the same way.
        If CallItem.CallDateTime.Year < 2000 Then Return

        If CallItem.CallDirection = CallDirection.Incoming Then
            Dim l, t As String
            ' For incoming calls, the shorter of Leg1 and AlternateCalledNr is the trunk, and the
            ' longer is the terminator; on a tie, Leg1 is the terminator. Leg1 "05" with "201"
            ' gives trunk "05" and terminator "201". A trunk value longer than four characters is
            ' passed through CInt.
            If AlternateCalledNr.Length > Leg1.Length Then
                l = Leg1
                t = AlternateCalledNr
            Else
                l = AlternateCalledNr
                t = Leg1
            End If
            CallItem.Originator = If(l.Length > 4, ParserCommon.FormatTrunkLeg(CInt(l)), ParserCommon.FormatTrunkLeg("0", l))
            CallItem.Terminator = t
            CallItem.CLID = CalledNumber
        ElseIf CallItem.CallDirection = CallDirection.Internal Then
            CallItem.Originator = If(AlternateCalledNr.IsNullOrWhitespace, Leg1, AlternateCalledNr)
            CallItem.Terminator = CalledNumber
            CallItem.Dialnumber = CalledNumber
        ElseIf CallItem.CallDirection = CallDirection.Transit Then
            ' The trunk number joins the last three characters of the trunk leg with the last
            ' three of AlternateCalledNr, or "000" when that is blank. Trunk "01" with "123456"
            ' gives "01456", which is 1456.
            Dim trunk As String = If(Leg1.IsNullOrWhitespace, Leg2, Leg1)
            Dim tord As String = If(AlternateCalledNr.IsNullOrWhitespace, "000000", AlternateCalledNr)
            Dim indexTrunk As Integer = If(trunk.Length >= 3, trunk.Length - 3, 0)
            Dim indexTord As Integer = If(tord.Length >= 3, tord.Length - 3, 0)

            CallItem.Originator = ParserCommon.FormatTrunkLeg(CInt(trunk.Substring(indexTrunk) & tord.Substring(indexTord)))
            CallItem.Terminator = ParserCommon.FormatTrunkLeg(0)
            CallItem.Dialnumber = CalledNumber
            ' The key depends only on duration. The first Transit record with a given duration is
            ' cached and not saved. The next one with the same duration takes fields from it,
            ' removes it and is saved.
            Dim TerminatorKey As String = GetKeyForCache(CallItem.CallDurationSeconds)
            If Not _recordsCache.ContainsKey(TerminatorKey) Then
                CallItem.Terminator = CalledNumber
                _recordsCache.Add(TerminatorKey, CallItem)
                Return
            Else
                Dim OriginatorKey As String = GetKeyForCache(CallItem.CallDurationSeconds)
                If _recordsCache.ContainsKey(OriginatorKey) Then
                    Dim bufCall As CallItem = _recordsCache(OriginatorKey)
                    ' A cached record with no DNIS gives its originator and terminator to this
                    ' record's Terminator and Dialnumber. A cached record with a DNIS keeps its
                    ' originator as Originator, and this record's trunk becomes the Terminator.
                    If bufCall.DNIS.IsNullOrWhitespace Then
                        CallItem.Terminator = bufCall.Originator
                        CallItem.Dialnumber = bufCall.Terminator
                        CallItem.CLID = CalledNumber
                    Else
                        CallItem.Terminator = CallItem.Originator
                        CallItem.Originator = bufCall.Originator
                        CallItem.Dialnumber = CalledNumber
                        CallItem.CLID = bufCall.Dialnumber
                    End If
                    _recordsCache.Remove(OriginatorKey)
                End If
            End If
        Else
            CallItem.Originator = Leg1
            If Not Leg2.IsNullOrEmpty Then
                CallItem.Terminator = ParserCommon.FormatTrunkLeg(CInt(Leg2))
            Else
                CallItem.Terminator = If(AlternateCalledNr.Length > 4, ParserCommon.FormatTrunkLeg(CInt(AlternateCalledNr)), ParserCommon.FormatTrunkLeg("0", AlternateCalledNr))
            End If
            CallItem.Dialnumber = If(Not AuthCode.IsNullOrWhitespace, AuthCode, CalledNumber)
        End If

        ' A Transfer record takes as its parent the last Regular call cached on the same external
        ' leg. The originator is checked before the terminator.
        If CallItem.RecordType = RecordTypeEnum.Transfer Then
            If ParserCommon.IsExternal(CallItem.Originator) Then
                If _recordsCache.ContainsKey(CallItem.Originator) Then
                    CallItem.ParentCallID = _recordsCache(CallItem.Originator).ID
                End If
            ElseIf ParserCommon.IsExternal(CallItem.Terminator) Then
                If _recordsCache.ContainsKey(CallItem.Terminator) Then
                    CallItem.ParentCallID = _recordsCache(CallItem.Terminator).ID
                End If
            End If
        End If
        ' The record is saved first and then cached, so a later Transfer on the same leg can refer
        ' to this record's ID.
        DatabaseWriter.Save(CallItem)
        UpdateRecordsCache(CallItem)
    End Sub

    ''' <summary>
    ''' Only Regular records are cached, under each of their legs that ParserCommon.IsExternal
    ''' accepts.
    ''' </summary>
    Private Sub UpdateRecordsCache(NewCall As CallItem)
        If NewCall.RecordType = RecordTypeEnum.Regular Then
            UpdateRecordsCacheByKey(NewCall.Originator, NewCall)
            UpdateRecordsCacheByKey(NewCall.Terminator, NewCall)
        End If
    End Sub

    ''' <summary>
    ''' Each external leg holds only its newest call. Any earlier entry for that leg is replaced,
    ''' and legs that are not external are ignored.
    ''' </summary>
    Private Sub UpdateRecordsCacheByKey(leg As String, item As CallItem)
        If ParserCommon.IsExternal(leg) Then
            ' purge records from the cache that are last seen on the same leg
            If _recordsCache.ContainsKey(leg) Then
                _recordsCache.Remove(leg)
            End If
            ' store new record
            _recordsCache.Add(leg, item)
        End If
    End Sub

    ''' <summary>
    ''' Equal durations always give the same key. For example, 90 seconds hashes "key_90".
    ''' </summary>
    Private Function GetKeyForCache(sec As Integer) As String
        Return $"key_{sec}".GetHashCode().ToString
    End Function

End Class
