Imports QuataRo.Tariscope.Common

''' <summary>
''' The syslog legs that share one connection id. The call is complete once it holds an answer
''' leg (the calling side) and an originate leg (the called side).
''' </summary>
Friend Class CiscoIosSyslogCallRecord
    Public ReadOnly Legs As New List(Of CiscoIosSyslogCallLeg)

    Public ReadOnly Property Id As String
        Get
            Return If(Legs.Count = 0, String.Empty, Legs(0).ConnectionID)
        End Get
    End Property

    Public Function IsFinished() As Boolean
        Return Legs.Any(Function(l) l.CallOrigin = CiscoIosSyslogCallOrigin.TerminatingLeg) AndAlso
               Legs.Any(Function(l) l.CallOrigin = CiscoIosSyslogCallOrigin.OriginatingLeg)
    End Function

    ''' <summary>
    ''' Saves the call; a call whose legs carry features (transfer, forward) is saved as a transfer.
    ''' </summary>
    Public Sub WriteDatatabase(parser As ParserCiscoIOS)
        Dim record As CiscoIosRecord = BuildRecord(parser)
        If Legs.Any(Function(l) l.LegFeatures.Count > 0) Then record.CallItem.RecordType = RecordTypeEnum.Transfer
        record.WriteToDatabase(parser.DatabaseWriter, Nothing)
    End Sub

    Public Sub WriteDatatabaseNoFeature(parser As ParserCiscoIOS)
        BuildRecord(parser).WriteToDatabase(parser.DatabaseWriter, Nothing)
    End Sub

    Private Function BuildRecord(parser As ParserCiscoIOS) As CiscoIosRecord
        Dim answerLeg = Legs.FirstOrDefault(Function(l) l.CallOrigin = CiscoIosSyslogCallOrigin.TerminatingLeg)
        Dim originateLeg = Legs.LastOrDefault(Function(l) l.CallOrigin = CiscoIosSyslogCallOrigin.OriginatingLeg)
        If answerLeg Is Nothing Then answerLeg = Legs.First
        If originateLeg Is Nothing Then originateLeg = Legs.Last

        Dim record As New CiscoIosRecord(parser._cdrFormat, parser.ActivePbxId)
        With record.CallItem
            .RecordType = RecordTypeEnum.Regular
            .CallDateTime = If(answerLeg.SetupTime = Date.MinValue, originateLeg.SetupTime, answerLeg.SetupTime)
            .CallDurationSeconds = originateLeg.Duration
            .RingTimeSeconds = originateLeg.RingTime
            .TerminateReason = originateLeg.TerminateReason
            .CLID = answerLeg.PeerAddress
            .Dialnumber = originateLeg.PeerAddress
            .RawData = String.Join(Environment.NewLine, Legs.Select(Function(l) l.LegData))
        End With
        record.IsOriginatorExternal = Not parser.IsInDNPlane(record.CallItem.CLID)
        record.IsTerminatorExternal = Not parser.IsInDNPlane(record.CallItem.Dialnumber)
        ' An external side is written as an unknown gateway, an internal one as its number;
        ' CiscoIosRecord then moves the numbers by direction.
        record.CallItem.Originator = If(record.IsOriginatorExternal, ParserCommon.FormatGateway("unknown"), record.CallItem.CLID)
        record.CallItem.Terminator = If(record.IsTerminatorExternal, ParserCommon.FormatGateway("unknown"), record.CallItem.Dialnumber)
        record.CallItem.CallDirection = ParserCommon.GetCallDirection(record.IsOriginatorExternal, record.IsTerminatorExternal)
        Return record
    End Function
End Class
