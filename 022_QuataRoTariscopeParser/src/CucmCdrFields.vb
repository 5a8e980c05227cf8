''' <summary>
''' Column header names of the exchange's call-detail export. Casing is not uniform
''' (destCause_value, huntPilotDN), so keep each string exactly as given.
''' </summary>
Friend Class CucmCdrFields

    ''' <summary>
    ''' Each header is a Public Const, so the compiler copies the string into every place that
    ''' refers to it, and renaming a header string needs those callers rebuilt.
    ''' </summary>
    Public Const OrigCause_Value As String = "origCause_Value"

    ''' <summary>
    ''' This header ends in lowercase "value", while the "origCause_Value" header above uses a
    ''' capital V.
    ''' </summary>
    Public Const DestCause_Value As String = "destCause_value"

    Public Const OrigLegCallIdentifier As String = "origLegCallIdentifier"

    Public Const DestLegIdentifier As String = "destLegIdentifier"

    ''' <summary>
    ''' The header writes "ID" in capitals before "_callId", while the constant's own name writes
    ''' "Id".
    ''' </summary>
    Public Const GlobalCallId_CallId As String = "globalCallID_callId"

    Public Const DateTimeOrigination As String = "dateTimeOrigination"

    Public Const DateTimeDisconnect As String = "dateTimeDisconnect"

    Public Const DateTimeConnect As String = "dateTimeConnect"

    Public Const OrigDeviceName As String = "origDeviceName"

    Public Const DestDeviceName As String = "destDeviceName"

    Public Const CallingPartyNumber As String = "callingPartyNumber"

    Public Const FinalCalledPartyNumber As String = "finalCalledPartyNumber"

    Public Const OriginalCalledPartyNumber As String = "originalCalledPartyNumber"

    Public Const LastRedirectDn As String = "lastRedirectDn"

    Public Const CallingPartyNumberPartition As String = "callingPartyNumberPartition"

    Public Const OriginalCalledPartyNumberPartition As String = "originalCalledPartyNumberPartition"

    Public Const FinalCalledPartyNumberPartition As String = "finalCalledPartyNumberPartition"

    Public Const AuthCodeDescription As String = "authCodeDescription"

    Public Const ClientMatterCode As String = "clientMatterCode"


    Public Const Duration As String = "duration"

    Public Const DestCallTerminationOnBehalfOf As String = "destCallTerminationOnBehalfOf"

    Public Const JoinOnBehalfOf As String = "joinOnBehalfOf"

    Public Const OrigIPAddr As String = "origIPAddr"

    Public Const DestIPAddr As String = "destIPAddr"

    Public Const CdrRecordType As String = "cdrRecordType"

    ''' <summary>
    ''' This constant and the three after it keep a lowercase first letter in their names, so
    ''' callers write CucmCdrFields.huntPilotDN, and so on; only the name casing differs, and each
    ''' string still holds the exact header.
    ''' </summary>
    Public Const huntPilotDN As String = "huntPilotDN"

    Public Const origSpan As String = "origSpan"

    Public Const outpulsedCalledPartyNumber As String = "outpulsedCalledPartyNumber"

    Public Const outpulsedCallingPartyNumber As String = "outpulsedCallingPartyNumber"

End Class

''' <summary>
''' Integer codes found in the joinOnBehalfOf column (see CucmCdrFields.JoinOnBehalfOf).
''' </summary>
Friend Class CucmCdrJoinOnBehalf

    ''' <summary>
    ''' The three codes are distinct integers (10, 4 and 27), so a single joinOnBehalfOf value can
    ''' equal at most one of these constants.
    ''' </summary>
    Public Const FromTransfer As Integer = 10

    Public Const Conference As Integer = 4

    Public Const Recording As Integer = 27

End Class
