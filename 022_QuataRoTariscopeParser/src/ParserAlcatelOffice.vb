' Turns Alcatel OmniPCX Office call accounting text into call records, in two forms that can share
' one stream. Lines that start with "<" are collected into a buffer, one line per ParseRow call,
' until a closing CallAccounting tag arrives; the buffer is then parsed as one XML record. Every
' other line goes to a configurable field parser. OnEquipmentChanged must run before any parsing,
' because it builds that field parser and loads the list of XML checksums already seen. Close
' writes the checksum list back, so XML records repeated across runs are skipped.
Option Compare Text

Imports System.Globalization
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.Parser.Model

Public Class ParserAlcatelOffice
    Inherits ParserTextStream

    Private Const PBX_NAME As String = "Alcatel OmniPCX Office"

    Private _cdrFormat As Model.FixedText.FileFormat
    Private StreamParser As ExternalFileProcessor
    ''' <summary>
    ''' Checksums of XML records already handled, oldest first; ParseCallXML caps the list at 5000,
    ''' and it is stored comma-joined in the format's SpecialData.
    ''' </summary>
    Private ReadOnly ProcessedItems As New List(Of String)
    ''' <summary>
    ''' Holds the lines of the XML record being read across ParseRow calls; ParseCallXML empties it
    ''' after every attempt.
    ''' </summary>
    Private ReadOnly _xmlCallContent As StringBuilder = New StringBuilder
    ''' <summary>
    ''' ParseRow collapses each doubled quote pair into a single quote, so ""x"" becomes "x" before
    ''' the line is buffered.
    ''' </summary>
    Private doubleDoubleQuotes As String = Convert.ToChar(&H22) & Convert.ToChar(&H22)
    Private doubleQuote As String = Convert.ToChar(&H22)

#Region "New"
    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Sub New(ByVal ConnectionString As String, ByVal DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property PBXName() As String
        Get
            Return PBX_NAME
        End Get
    End Property

    Public Overrides Function IsSupported(ByVal featureType As Parser.PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.CallDetailedCosts, PbxParserFeature.ModularStream, PbxParserFeature.GateLCRCost_INBraommo,
                PbxParserFeature.BrandUnitsCost
                Return True
            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    Protected Overrides Sub OnEquipmentChanged()
        MyBase.OnEquipmentChanged()
        'Custom format setting
        Using _sqlConn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
            ' The embedded default format is handed to ReadCdrFormat, and the format it returns is
            ' forced to Custom before the field parser is built from it.
            _cdrFormat = ReadCdrFormat(Of Model.FixedText.FileFormat)(_cdrFormat.FromXml(My.Resources.alcatel_office_default_format))
            _cdrFormat.FileType = Model.FixedText.EnumFileFormat.Custom

            'Init processed items list
            ProcessedItems.Clear()
            ' The list is cleared first so checksums from previously selected equipment are not
            ' kept; a failure while splitting SpecialData is left to TryAction and leaves the list
            ' empty.
            Call TryAction(Sub()
                               ProcessedItems.AddRange(_cdrFormat.SpecialData.Split(","c, StringSplitOptions.None))
                           End Sub)
            ' Load DNRange list
            DNRanges.Instance(_sqlConn).Load(_equipmentId)
            ' Built only after _cdrFormat is final, so custom rows use the current equipment's
            ' format; Init must run before ParseRowCustom.
            StreamParser = New ExternalFileProcessor With
                {
                    .CustomFormat = _cdrFormat,
                    .DataFormatType = enumDataFormat.Custom
                }
            StreamParser.Init()
        End Using
    End Sub

    Public Overrides Function CustomCommand(ByVal parameters() As String) As Object
        ' Under Option Compare Text these cases also match in other letter case; an empty array
        ' fails on parameters(0).
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Alcatel OmniPCX Office XML, Custom"
            Case "PREFERREDSOURCE"
                Return "File"
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

#End Region

    Public Overrides Sub Close()
        MyBase.Close()
        ' The checksum list is saved after the base close, so the next run skips records already
        ' stored.
        _cdrFormat.SpecialData = String.Join(",", ProcessedItems.ToArray)
        SaveCdrFormat(_cdrFormat)
    End Sub

    Protected Overrides Sub ParseRow(ByVal row As String)
        ' Null characters are removed first, so the whitespace test and the "<" test see only real
        ' content.
        row = row.Replace(vbNullChar, String.Empty)
        If Not row.IsNullOrWhitespace Then
            If row.Trim.StartsWith("<") Then
                row = row.Replace(vbTab, String.Empty).Replace(doubleDoubleQuotes, doubleQuote).Trim
                ' String.Contains is case-sensitive here even under Option Compare Text; this cut
                ' keeps the list wrapper element out of the per-record buffer.
                If row.Contains("CallAccountingList") Then
                    'This is a ugly fix of ugly code
                    row = row.SubstringFrom(">")
                End If
                ' The XML declaration and comments are left out because each record is parsed as a
                ' document of its own.
                If Not row.StartsWith("<?xml ") AndAlso Not row.StartsWith("<!--") Then
                    _xmlCallContent.AppendLine(row)
                    ' The closing tag must stand alone on its trimmed line; the comparison ignores
                    ' case because of Option Compare Text.
                    If row = "</CallAccounting>" Then
                        ParseCallXML(_xmlCallContent)
                    End If
                End If
            Else
                ParseRowCustom(row)
            End If
        End If
    End Sub

#Region "Read Data"
    ''' <summary>
    ''' Returns DefaultValue when the column is missing or reading it throws; a DBNull value yields
    ''' an empty string, not the default.
    ''' </summary>
    Private Shared Function GetField(ByVal Fields As DataRow, ByVal FieldName As String,
                                     Optional ByVal DefaultValue As String = "") As String
        Try
            If Fields.Table.Columns.Contains(FieldName) Then
                Return Fields(FieldName).ToString
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Relies on StreamParser, so it is valid only after OnEquipmentChanged.
    ''' </summary>
    Private Function IsFieldConfigured(ByVal FieldName As String) As Boolean
        Return StreamParser.IsFieldInOutput(FieldName)
    End Function
#End Region

#Region "Conversions"

    ''' <summary>
    ''' "A123" gives "123"; "L5", "N5" and "P5" go through FormatTrunkLeg with "0"; anything else is
    ''' kept as is. The result is cut to 8 characters, so "123456789" becomes "12345678".
    ''' </summary>
    Private Shared Function ConvAlcatelUser(ByVal User As String) As String
        Dim result As String
        If String.IsNullOrEmpty(User) Then Return String.Empty
        Select Case User.Substring(0, 1).ToUpper
            Case "A"
                result = User.Substring(1)
            Case "L", "N", "P"
                result = FormatTrunkLeg(User.Substring(1), "0")
            Case Else
                result = User
        End Select
        If result.Length > 8 Then result = result.Substring(0, 8)
        Return result
    End Function

#End Region

#Region "Custom"
    Private Sub ParseRowCustom(ByVal row As String)
        ' A row the field parser returns as Nothing is skipped; a Type other than "-->" or "<--"
        ' drops the row, and a missing Type counts as outgoing.
        Dim cdrRow As DataRow = StreamParser.ParseRow(row)
        If cdrRow IsNot Nothing Then
            Dim item = DatabaseWriter.CreateCall()

            Select Case GetField(cdrRow, "Type", "-->")
                Case "-->"
                    item.CallDirection = CallDirection.Outgoing
                Case "<--"
                    item.CallDirection = CallDirection.Incoming
                Case Else
                    Return
            End Select

            ' Dots are removed from the external number before ParseCLID sees it.
            Dim ExternalCorrespondent = GetField(cdrRow, "ExternalCorrespondent", "").Replace(".", "")
            Dim UserID = GetField(cdrRow, "Line")
            Dim ChargedUser = GetField(cdrRow, "ChargedUser")
            Dim Date_ = GetField(cdrRow, "Date", "01/01/2000")
            Dim Time_ = GetField(cdrRow, "Time", "00:00:00")
            Dim Duration = GetField(cdrRow, "Duration", "00:00:00")
            Dim Ring = GetField(cdrRow, "Ring", "00:00")
            Dim Facilities = GetField(cdrRow, "Facilities", "")

            '-- Common part
            If item.CallDirection = CallDirection.Incoming Then
                item.Originator = ConvAlcatelUser(UserID)
                If item.Originator = String.Empty Then
                    item.Originator = FormatTrunkLeg(0)
                End If
                item.Terminator = ConvAlcatelUser(ChargedUser)
                item.CLID = ParseCLID(ExternalCorrespondent)
            Else
                item.Originator = ConvAlcatelUser(ChargedUser)
                item.Terminator = ConvAlcatelUser(UserID)
                If item.Terminator = String.Empty Then
                    item.Terminator = FormatTrunkLeg(0)
                End If
                item.Dialnumber = ParseCLID(ExternalCorrespondent)
            End If
            ' Date "05/03/24" with time "14:30:15" gives 5 March 2024 14:30:15 local; a duration
            ' of "00:01:30" gives 90 seconds.
            item.CallDateTime = DateTime.ParseExact(Date_, "dd/MM/yy", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal) +
                                TimeSpan.Parse(Time_)
            item.CallDurationSeconds = CInt(TimeSpan.Parse(Duration).TotalSeconds)
            ' Ring is minutes and seconds, so "00:12" becomes "00:00:12", which is 12 seconds.
            item.RingTimeSeconds = CInt(TimeSpan.Parse("00:" & Ring).TotalSeconds)
            item.DNIS = Facilities
            DatabaseWriter.SaveAsync(item)
        End If
    End Sub


#End Region

#Region "Parsing XML"

    ''' <summary>
    ''' Exceptions from any step, such as a missing element or a bad date, are logged and raised
    ''' through OnParseError with the buffered text; the Finally block still runs on every Exit Sub.
    ''' </summary>
    Private Sub ParseCallXML(ByVal XmlCallContent As StringBuilder)
        Try
            Dim doc = XDocument.Parse(XmlCallContent.ToString)
            Dim item = DatabaseWriter.CreateCall()

            Dim ChecksumValue = doc.Root.Element("Checksum").Value.ToString
            ' A checksum already in the list ends the record without saving it, which removes
            ' duplicates within a run and across runs.
            If ProcessedItems.Contains(ChecksumValue) Then Exit Sub
            ProcessedItems.Add(ChecksumValue)
            'avoid too long list
            If ProcessedItems.Count > 5000 Then
                ProcessedItems.Remove(ProcessedItems.First)
            End If

            Dim CallDate = doc.Root.Element("Date").Value.ToString
            Dim CallTime = doc.Root.Element("Time").Value.ToString
            Dim CallDuration = doc.Root.Element("CallDuration").Value.ToString
            Dim CommunicationType = doc.Root.Element("CommunicationType").Value.ToString

            item.CallDateTime = DateTime.ParseExact(CallDate, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal) + TimeSpan.Parse(CallTime)
            item.CallDurationSeconds = CInt(TimeSpan.Parse(CallDuration).TotalSeconds)
            ' Any other communication type ends without saving, though its checksum is already
            ' recorded.
            Select Case CommunicationType.ToLower
                Case "outgoing", "outgoingtransfer", "outgoingtransit", "outgoingtransfertransit", "outgoingdiverted", "outgoingpriority", "outgoingdivertedprivate", "outgoingprivate", "outgoingtransferprivate"
                    item.CallDirection = CallDirection.Outgoing
                    item.Originator = doc.Root.Element("ChargedUserID").Value.ToString
                    item.Terminator = FormatTrunkLeg(CInt(doc.Root.Element("TrunkID").Value.ToString))
                    item.Dialnumber = doc.Root.Element("DialledNumber").Value.ToString
                    ' Outgoing types containing "transfer" are flagged as transfers; the other
                    ' outgoing variants keep the default record type.
                    If CommunicationType.ToLower.Contains("transfer") Then item.RecordType = RecordTypeEnum.TRANSFER
                Case "incoming", "incomingtransfer"
                    item.CallDirection = CallDirection.Incoming
                    ' An incoming call with zero duration is marked as not answered.
                    If item.CallDurationSeconds = 0 Then item.RecordType = RecordTypeEnum.NotAnswered
                    item.Terminator = doc.Root.Element("ChargedUserID").Value.ToString
                    item.Originator = FormatTrunkLeg(CInt(doc.Root.Element("TrunkID").Value.ToString))
                    ' The CLID read is wrapped in TryAction, so a missing DialledNumber does not
                    ' stop an incoming record from being saved.
                    TryAction(Sub()
                                  item.CLID = doc.Root.Element("DialledNumber").Value.ToString
                              End Sub)
                    item.RingTimeSeconds = CInt(TimeSpan.Parse(doc.Root.Element("RingingDuration").Value.ToString).TotalSeconds)
                Case Else
                    Exit Sub

            End Select
            DatabaseWriter.SaveAsync(item)

        Catch ex As Exception
            Logger.Exception(ex)
            OnParseError(Me, New ParserErrorEventArgs(ex.ToString, XmlCallContent.ToString))
        Finally
            ' Clearing the buffer here lets the next record start empty even when this one failed
            ' or was skipped.
            XmlCallContent.Length = 0
        End Try
    End Sub

#End Region
End Class
