' Wraps one CDR line, already split into a string array, as a single call leg. The constructor
' reads fields by CallLegField index through GetW, which returns an empty string for any index
' past the end of the array, and it caches the leg type, direction, feature ID, numbers and the
' three times. Later accessors read the same array again. Transfer and forward details come from
' different feature fields depending on the cached leg type. Instances are built only through
' Create, because both constructors are private.
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.Parser.CiscoIos


Class CiscoIosCallLeg
    ''' <summary>
    ''' The caller's array reference is stored as is, and GetLeg hands back this same instance.
    ''' </summary>
    Private ReadOnly Leg As String()
    ''' <summary>
    ''' Holds -1 for an empty array, so GetW then returns an empty string for every index.
    ''' </summary>
    Private ReadOnly LegMaxItem As Integer

    Private ReadOnly LegDirection As LegDirectionEnum
    Private ReadOnly LegType As LegTypeEnum
    Private ReadOnly LegConfID As String = String.Empty
    Private ReadOnly LegCallID As Integer
    Private ReadOnly LegFeatureID As Integer
    Private ReadOnly LegSessionDuration As Integer
    Private ReadOnly LegProtocolType As LegProtocolTypeEnum
    Public ReadOnly CLID As String = String.Empty
    Public ReadOnly DNIS As String = String.Empty
    Private ReadOnly LegSetupTime As Date
    Private ReadOnly LegConnectTime As Date
    Private ReadOnly LegDisconnectTime As Date
    Public ReadOnly LegUnixTime As Long

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The output looks like "LegOriginate:TWC FeatureID=5 CLID=100 DNIS=200", with the direction
    ''' first.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{4}:{0} FeatureID={1} CLID={2} DNIS={3}", LegType, LegFeatureID, CLID, DNIS, LegDirection)

    End Function

    Private Sub New(ByVal ThisLeg As String(), ByVal _cdrFormat As CiscoIOSConfiguration)
        Leg = ThisLeg
        LegMaxItem = Leg.GetUpperBound(0)
        ' Lowercased invariantly, so the same gateway call ID written in different case gives
        ' equal strings.
        LegConfID = GetW(CallLegField.GatewayCallID).ToLowerInvariant
        ' These string-to-number assignments rely on implicit conversion, so an empty or
        ' non-numeric field makes construction throw.
        LegCallID = GetW(CallLegField.CallID)
        LegUnixTime = GetW(CallLegField.UnixTime)

        ' LegType must be set before pGetFeatureID runs, because that method calls GetLegType. Set
        ' later, it would still read None, and TWC legs would take their feature ID from
        ' FeatureField4.
        LegType = pGetType()
        LegProtocolType = pGetLegProtocolType()
        LegDirection = pGetDirection()
        ' Val parses a leading number and gives 0 for empty text, so "12abc" becomes 12 and ""
        ' becomes 0.
        LegFeatureID = Val(pGetFeatureID())
        LegSessionDuration = GetW(CallLegField.Override_session_time)
        CLID = GetW(CallLegField.Clid)
        DNIS = GetW(CallLegField.Dnis)

        ' When this switch is on, the calling-user field replaces the CLID, and GetOriginator
        ' returns that value.
        If (_cdrFormat.CallingUserAsOriginator) Then CLID = GetW(CallLegField.CallingUser)

        ' An empty time field becomes Date.MinValue, while a malformed one is logged and rethrown,
        ' so construction fails.
        LegSetupTime = CiscoIosGeneric.ConvertDateTime(GetW(CallLegField.SetupTime))
        LegConnectTime = CiscoIosGeneric.ConvertDateTime(GetW(CallLegField.ConnectTime))
        LegDisconnectTime = CiscoIosGeneric.ConvertDateTime(GetW(CallLegField.DisconnectTime))
    End Sub

    Public Shared Function Create(ByVal RecWords As String(), ByVal _cdrFormat As CiscoIOSConfiguration) As CiscoIosCallLeg
        Return New CiscoIosCallLeg(RecWords, _cdrFormat)
    End Function

    Public Function GetW(Index As CallLegField) As String
        Try
            ' Any exception during the lookup is swallowed and also yields an empty string.
            If LegMaxItem >= Index Then
                Return Leg(Index)
            Else
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try
    End Function
    Public Function GetInt(ByVal Index As CallLegField) As Integer
        Dim RetVal As Integer = 0
        ' When the field doesn't parse, TryParse leaves 0, so a missing or non-numeric field gives
        ' 0.
        Integer.TryParse(GetW(Index), RetVal)
        Return RetVal
    End Function

    Public Function GetLeg() As String()
        Return Leg
    End Function

    ''' <summary>
    ''' A non-empty disconnect cause is read as hex, so "10" becomes reason 16. When the cause is
    ''' empty, raw field 69 is split on "." and its third part is converted, so "a.b.16" gives 16.
    ''' Without field 69 or a third part, the result is Unknown. A non-hex cause makes
    ''' Convert.ToInt32 throw.
    ''' </summary>
    Public Function GetCallTerminationReason() As EnumTerminateReason
        Dim DisconnectCause = GetW(CallLegField.DisconnectCause).Trim
        If String.IsNullOrEmpty(DisconnectCause) Then
            If (Leg.GetUpperBound(0) >= 69) Then
                Dim DisconnectCodeParts = Leg(69).Split(".")
                If DisconnectCodeParts.GetUpperBound(0) >= 2 Then
                    Return CType(DisconnectCodeParts(2).Val, EnumTerminateReason)
                Else
                    Return EnumTerminateReason.Unknown
                End If
            Else
                Return EnumTerminateReason.Unknown
            End If
        Else
            Return CType(Convert.ToInt32(DisconnectCause, 16), EnumTerminateReason)
        End If
    End Function

    Public Function GetLegType() As LegTypeEnum
        Return LegType
    End Function

    Private Function pGetType() As LegTypeEnum

        ' The text must match exactly. "RESUME" maps to RESUME_CALL, and any other value,
        ' including an empty field, gives None.
        Select Case GetW(CallLegField.FeatureType)
            Case "TWC"
                Return LegTypeEnum.TWC
            Case "CFBY"
                Return LegTypeEnum.CFBY
            Case "CFA"
                Return LegTypeEnum.CFA
            Case "CFNA"
                Return LegTypeEnum.CFNA
            Case "HOLD"
                Return LegTypeEnum.HOLD
            Case "RESUME"
                Return LegTypeEnum.RESUME_CALL
            Case "BXFER"
                Return LegTypeEnum.BXFER
            Case "CXFER"
                Return LegTypeEnum.CXFER
            Case Else
                Return LegTypeEnum.None
        End Select
    End Function
    Public ReadOnly Property GetDirection As LegDirectionEnum
        Get
            Return LegDirection
        End Get
    End Property

    Private Function pGetDirection() As LegDirectionEnum

        ' "answer" and "callback" both count as an answering leg; every other value, including
        ' empty, is LegUnknown.
        Select Case GetW(CallLegField.CallOrigin)
            Case "originate"
                Return LegDirectionEnum.LegOriginate
            Case "answer", "callback"
                Return LegDirectionEnum.LegAnswer
            Case Else
                Return LegDirectionEnum.LegUnknown
        End Select
    End Function
    Public ReadOnly Property GetLegProtocolType As LegProtocolTypeEnum
        Get
            Return LegProtocolType
        End Get
    End Property

    Private Function pGetLegProtocolType() As LegProtocolTypeEnum
        Try
            ' The field text is converted implicitly to the enum. When that conversion throws, for
            ' example on empty or non-numeric text, the result is ProtocolUnknown.
            Return GetW(CallLegField.LegType)
        Catch
            Return LegProtocolTypeEnum.ProtocolUnknown
        End Try
    End Function
    Public Function GetSetupTime() As Date
        Return LegSetupTime
    End Function
    Public Function GetConnectTime() As Date
        Return LegConnectTime
    End Function
    Public Function GetDisconnectTime() As Date
        Return LegDisconnectTime
    End Function
    Public Function GetSessionDuration() As Integer
        Return LegSessionDuration
    End Function
    Public Function GetConfID() As String
        Return LegConfID
    End Function
    Public Function GetCallID() As Integer
        Return LegCallID
    End Function
    Public Function GetFeatureID() As Integer
        Return LegFeatureID
    End Function
    ''' <summary>
    ''' TWC legs carry their feature ID in FeatureField6; all other legs use FeatureField4.
    ''' </summary>
    Private Function pGetFeatureID() As String
        If GetLegType() = LegTypeEnum.TWC Then
            Return GetW(CallLegField.FeatureField6)
        End If
        Return GetW(CallLegField.FeatureField4)
    End Function
    Public Function GetOriginator() As String
        Return CLID
    End Function
    Public Function GetTerminator() As String
        ' For TWC legs, FeatureField4 holds the terminator rather than the feature ID, so DNIS is
        ' bypassed.
        If GetLegType() = LegTypeEnum.TWC Then
            Return GetW(CallLegField.FeatureField4)
        End If
        Return DNIS
    End Function
    Public ReadOnly Property TransferStatus As TransferStatusEnum
        Get
            ' Only CXFER legs carry a status, in FeatureField9, converted implicitly to the enum.
            If GetLegType() = LegTypeEnum.CXFER Then Return GetW(CallLegField.FeatureField9)
            Return TransferStatusEnum.Unknown
        End Get
    End Property
    ''' <summary>
    ''' Transfer legs (BXFER, CXFER) place reason, forwarder, forwardee and forward-to in
    ''' FeatureField8, 10, 11 and 12. Forward legs (CFA, CFBY, CFNA) use FeatureField7, 9, 10 and
    ''' 11, one position lower, so these four properties must change together.
    ''' </summary>
    Public ReadOnly Property ForwardReason As CallForwardReasonEnum
        Get


            Select Case GetLegType()
                Case LegTypeEnum.BXFER, LegTypeEnum.CXFER
                    Return GetW(CallLegField.FeatureField8)

                Case LegTypeEnum.CFA, LegTypeEnum.CFBY, LegTypeEnum.CFNA
                    Return GetW(CallLegField.FeatureField7)

                Case Else
                    Return CallForwardReasonEnum.CallForwardunknown
            End Select

        End Get
    End Property
    Public ReadOnly Property ForwarderID As String
        Get
            Select Case GetLegType()
                Case LegTypeEnum.BXFER, LegTypeEnum.CXFER
                    Return GetW(CallLegField.FeatureField10)
                Case LegTypeEnum.CFA, LegTypeEnum.CFBY, LegTypeEnum.CFNA
                    Return GetW(CallLegField.FeatureField9)
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property
    Public ReadOnly Property ForwardeeID As String
        Get
            Select Case GetLegType()
                Case LegTypeEnum.BXFER, LegTypeEnum.CXFER
                    Return GetW(CallLegField.FeatureField11)
                Case LegTypeEnum.CFA, LegTypeEnum.CFBY, LegTypeEnum.CFNA
                    Return GetW(CallLegField.FeatureField10)
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property ForwardToID As String
        Get
            Select Case GetLegType()
                Case LegTypeEnum.BXFER, LegTypeEnum.CXFER
                    Return GetW(CallLegField.FeatureField12)
                Case LegTypeEnum.CFA, LegTypeEnum.CFBY, LegTypeEnum.CFNA
                    Return GetW(CallLegField.FeatureField11)
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property RingTime As Integer
        Get

            Try
                ' Reparses the raw fields instead of using the cached times. A setup of 10:00:00
                ' and connect of 10:00:12 gives 12. With no connect time, MinValue minus the setup
                ' time overflows the Integer conversion, and the catch turns that into 0.
                Return (CiscoIosGeneric.ConvertDateTime(GetW(CallLegField.ConnectTime)) - CiscoIosGeneric.ConvertDateTime(GetW(CallLegField.SetupTime))).TotalSeconds
            Catch
                Return 0
            End Try
        End Get
    End Property


End Class
