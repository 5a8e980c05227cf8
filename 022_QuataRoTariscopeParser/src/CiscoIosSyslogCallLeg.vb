Imports QuataRo.Tariscope.Common

''' <summary>
''' One "%VOIPAAA-5-VOIP_CALL_HISTORY:" syslog row: "Name value" pairs separated by ", ", such as
''' CallLegType, ConnectionId, SetupTime, PeerAddress, DisconnectCause (hexadecimal),
''' ConnectTime, DisconnectTime and CallOrigin (1 answer leg, 2 originate leg).
''' </summary>
Friend Class CiscoIosSyslogCallLeg
    ''' <summary>
    ''' The whole row as received; BuildRecord joins these rows into the call's raw data.
    ''' </summary>
    Public ReadOnly LegData As String
    ''' <summary>
    ''' Names match case-insensitively, so "connectionid" finds ConnectionId.
    ''' </summary>
    Public ReadOnly Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The constructor leaves this list empty.
    ''' </summary>
    Public ReadOnly LegFeatures As New List(Of CiscoIosSyslogFeature)
    Public ReadOnly ConnectionID As String = String.Empty
    Public ReadOnly CallOrigin As CiscoIosSyslogCallOrigin = CiscoIosSyslogCallOrigin.Unknown
    Public ReadOnly SetupTime As Date
    Public ReadOnly ConnectTime As Date
    Public ReadOnly DisconnectTime As Date

    Public Sub New(row As String, ignoreZone As Boolean)
        LegData = row
        Dim text As String = row.SubstringFrom("VOIP_CALL_HISTORY:")
        ' Example: "CallLegType 1, ConnectionId 1A2B 3C4D" gives CallLegType "1" and ConnectionId
        ' "1A2B 3C4D", since only the first space of each pair splits name from value.
        For Each pair As String In text.Split({", "}, StringSplitOptions.RemoveEmptyEntries)
            Dim item As String = pair.Trim()
            Dim space As Integer = item.IndexOf(" "c)
            If space > 0 Then
                ' A name repeated later in the row replaces the earlier value.
                Values(item.Substring(0, space)) = item.Substring(space + 1).Trim()
            ElseIf item.Length > 0 Then
                ' A bare name with no value is stored with an empty value.
                Values(item) = String.Empty
            End If
        Next
        ' Spaces are removed, so "1A2B 3C4D" becomes "1A2B3C4D", the key that groups the legs of
        ' one call.
        ConnectionID = GetValue("ConnectionId").Replace(" ", String.Empty)
        ' A missing or non-numeric CallOrigin leaves the origin as Unknown.
        If GetValue("CallOrigin").IsNumeric Then CallOrigin = CType(CInt(GetValue("CallOrigin")), CiscoIosSyslogCallOrigin)
        SetupTime = ReadTime("SetupTime", ignoreZone)
        ConnectTime = ReadTime("ConnectTime", ignoreZone)
        DisconnectTime = ReadTime("DisconnectTime", ignoreZone)
    End Sub

    Public Function GetValue(name As String) As String
        Dim value As String = Nothing
        ' A missing name gives String.Empty and stored values are never Nothing, so callers can
        ' use Length or Trim without a null check.
        Return If(Values.TryGetValue(name, value), value, String.Empty)
    End Function

    Private Function ReadTime(name As String, ignoreZone As Boolean) As Date
        Dim value As String = GetValue(name)
        ' An unanswered leg has no usable connect time; it reads as Date.MinValue.
        If value.Length < 8 Then Return Date.MinValue
        ' The second argument is True unless the zone is to be ignored; any failure inside
        ' ConvertDateTime also gives Date.MinValue.
        Try
            Return CiscoIosGeneric.ConvertDateTime(value, Not ignoreZone)
        Catch
            Return Date.MinValue
        End Try
    End Function

    Public ReadOnly Property PeerAddress As String
        Get
            Return GetValue("PeerAddress")
        End Get
    End Property

    ''' <summary>
    ''' Seconds from connect to disconnect; 0 when the leg was never connected.
    ''' </summary>
    Public ReadOnly Property Duration As Integer
        Get
            ' Example: connected at 10:00:00 and disconnected at 10:02:30 gives 150. A disconnect
            ' that is not after the connect gives 0.
            If ConnectTime = Date.MinValue OrElse DisconnectTime <= ConnectTime Then Return 0
            Return CInt((DisconnectTime - ConnectTime).TotalSeconds)
        End Get
    End Property

    Public ReadOnly Property RingTime As Integer
        Get
            ' Seconds from setup to connect. It is 0 when either time is missing or when the
            ' connect is not after the setup.
            If ConnectTime = Date.MinValue OrElse SetupTime = Date.MinValue OrElse ConnectTime <= SetupTime Then Return 0
            Return CInt((ConnectTime - SetupTime).TotalSeconds)
        End Get
    End Property

    Public ReadOnly Property TerminateReason As EnumTerminateReason
        Get
            Dim cause As String = GetValue("DisconnectCause").Trim()
            Try
                ' The cause is hexadecimal, so "10" gives 16 and "1f" gives 31, which is then cast
                ' to the enum. Empty or invalid text gives Unknown.
                Return If(cause.Length = 0, EnumTerminateReason.Unknown, CType(Convert.ToInt32(cause, 16), EnumTerminateReason))
            Catch
                Return EnumTerminateReason.Unknown
            End Try
        End Get
    End Property
End Class
