''' <summary>
''' Holds one call quality record. Properties are plain storage with no validation, parsing or range
''' checks.
''' </summary>
Public Class CmrRecord
    ''' <summary>
    ''' ID and CallID are Long, while every other numeric field is a 32-bit Integer.
    ''' </summary>
    Public Property ID() As Long
        Get
            ' The getter hands back the backing field as is, so a record that was never assigned
            ' reads 0 here, and repeated reads give the same value until the setter runs again.
            Return _ID
        End Get
        Set(ByVal value As Long)
            ' The setter overwrites the field unconditionally: it does not compare with the old
            ' value, raises no event and applies no bounds, so the last assignment always wins.
            _ID = value
        End Set
    End Property

    Public Property CallID() As Long
        Get
            ' CallID keeps its own backing field apart from ID, and setting either one never
            ' changes the other.
            Return _CallID
        End Get
        Set(ByVal value As Long)
            _CallID = value
        End Set
    End Property

    Public Property cdrRecordType() As Integer
        Get
            Return _cdrRecordType
        End Get
        Set(ByVal value As Integer)
            ' Any Int32 is accepted here, so no set of allowed record type codes is enforced by
            ' this class.
            _cdrRecordType = value
        End Set
    End Property

    Public Property globalCallID_callManagerId() As Integer
        Get
            Return _globalCallID_callManagerId
        End Get
        Set(ByVal value As Integer)
            ' globalCallID_callManagerId and globalCallId_callId differ in name only by case and
            ' suffix, but they write to two separate backing fields.
            _globalCallID_callManagerId = value
        End Set
    End Property

    Public Property globalCallId_callId() As Integer
        Get
            Return _globalCallId_callId
        End Get
        Set(ByVal value As Integer)
            ' The three globalCallId properties are not tied together, so a caller can set one
            ' without the others and nothing keeps them consistent.
            _globalCallId_callId = value
        End Set
    End Property

    Public Property nodeId() As Integer
        Get
            Return _nodeId
        End Get
        Set(ByVal value As Integer)
            _nodeId = value
        End Set
    End Property

    Public Property callIdentifier() As Integer
        Get
            Return _callIdentifier
        End Get
        Set(ByVal value As Integer)
            _callIdentifier = value
        End Set
    End Property

    Public Property directoryNumber() As Integer
        Get
            Return _directoryNumber
        End Get
        Set(ByVal value As Integer)
            ' directoryNumber is held as an Integer, so leading zeros cannot survive. For example,
            ' assigning CInt("0123") stores 123.
            _directoryNumber = value
        End Set
    End Property

    ''' <summary>
    ''' dateTimeStamp is stored as a 32-bit Integer, so any value assigned must fit Int32. No
    ''' conversion to a date happens here.
    ''' </summary>
    Public Property dateTimeStamp() As Integer
        Get
            Return _dateTimeStamp
        End Get
        Set(ByVal value As Integer)
            ' A Long above 2,147,483,647 that is converted to this Integer setter throws
            ' OverflowException during the conversion, before the setter runs, so the previous
            ' value stays in place.
            _dateTimeStamp = value
        End Set
    End Property

    ''' <summary>
    ''' Packet, octet, jitter and latency counters take any Integer, including negative or zero
    ''' values, exactly as assigned.
    ''' </summary>
    Public Property numberPacketsSent() As Integer
        Get
            Return _numberPacketsSent
        End Get
        Set(ByVal value As Integer)
            ' The packet and octet counters are stored independently, and no relation between
            ' sent, received and lost counts is checked.
            _numberPacketsSent = value
        End Set
    End Property

    Public Property numberOctetsSent() As Integer
        Get
            Return _numberOctetsSent
        End Get
        Set(ByVal value As Integer)
            ' This counter tops out at 2,147,483,647. Under Visual Basic's default checked
            ' arithmetic, a caller computing numberOctetsSent + 1 at that value gets an
            ' OverflowException rather than a wrapped negative number.
            _numberOctetsSent = value
        End Set
    End Property

    Public Property numberPacketsReceived() As Integer
        Get
            Return _numberPacketsReceived
        End Get
        Set(ByVal value As Integer)
            _numberPacketsReceived = value
        End Set
    End Property

    Public Property numberOctetsReceived() As Integer
        Get
            Return _numberOctetsReceived
        End Get
        Set(ByVal value As Integer)
            _numberOctetsReceived = value
        End Set
    End Property

    Public Property numberPacketsLost() As Integer
        Get
            Return _numberPacketsLost
        End Get
        Set(ByVal value As Integer)
            ' For example, numberPacketsSent = 100, numberPacketsReceived = 100 and
            ' numberPacketsLost = 5 are all stored as given, even though they do not add up.
            _numberPacketsLost = value
        End Set
    End Property

    Public Property jitter() As Integer
        Get
            Return _jitter
        End Get
        Set(ByVal value As Integer)
            _jitter = value
        End Set
    End Property

    Public Property latency() As Integer
        Get
            Return _latency
        End Get
        Set(ByVal value As Integer)
            _latency = value
        End Set
    End Property

    ''' <summary>
    ''' String fields are Nothing until assigned. No trimming or empty-string substitution is done.
    ''' </summary>
    Public Property pkid() As String
        Get
            Return _pkid
        End Get
        Set(ByVal value As String)
            ' Visual Basic's = operator treats Nothing and "" as equal. String.IsNullOrEmpty also
            ' treats them alike, but calling a member such as Length on an unassigned value throws
            ' NullReferenceException.
            _pkid = value
        End Set
    End Property

    Public Property directoryNumberPartition() As String
        Get
            Return _directoryNumberPartition
        End Get
        Set(ByVal value As String)
            _directoryNumberPartition = value
        End Set
    End Property

    Public Property deviceName() As String
        Get
            Return _deviceName
        End Get
        Set(ByVal value As String)
            ' The getter returns the stored string reference, and because .NET strings are
            ' immutable, a caller cannot change the held text through that value.
            _deviceName = value
        End Set
    End Property

    Public Property globalCallId_ClusterId() As String
        Get
            Return _globalCallId_ClusterId
        End Get
        Set(ByVal value As String)
            _globalCallId_ClusterId = value
        End Set
    End Property

    ''' <summary>
    ''' CCR through MLQKvr are kept as text exactly as assigned. Nothing here parses them as
    ''' numbers.
    ''' </summary>
    Public Property CCR() As String
        Get
            Return _CCR
        End Get
        Set(ByVal value As String)
            ' These values stay strings, so comparing them as text orders "10" before "9". A
            ' caller must parse them first to compare them numerically.
            _CCR = value
        End Set
    End Property

    Public Property ICR() As String
        Get
            Return _ICR
        End Get
        Set(ByVal value As String)
            _ICR = value
        End Set
    End Property

    Public Property ICRmx() As String
        Get
            Return _ICRmx
        End Get
        Set(ByVal value As String)
            _ICRmx = value
        End Set
    End Property

    Public Property CS() As String
        Get
            Return _CS
        End Get
        Set(ByVal value As String)
            _CS = value
        End Set
    End Property

    Public Property SCS() As String
        Get
            Return _SCS
        End Get
        Set(ByVal value As String)
            _SCS = value
        End Set
    End Property

    Public Property MLQK() As String
        Get
            Return _MLQK
        End Get
        Set(ByVal value As String)
            _MLQK = value
        End Set
    End Property

    Public Property MLQKmn() As String
        Get
            Return _MLQKmn
        End Get
        Set(ByVal value As String)
            _MLQKmn = value
        End Set
    End Property

    Public Property MLQKmx() As String
        Get
            Return _MLQKmx
        End Get
        Set(ByVal value As String)
            _MLQKmx = value
        End Set
    End Property

    Public Property MLQKav() As String
        Get
            Return _MLQKav
        End Get
        Set(ByVal value As String)
            _MLQKav = value
        End Set
    End Property

    Public Property MLQKvr() As String
        Get
            Return _MLQKvr
        End Get
        Set(ByVal value As String)
            ' MLQKvr follows the same pass-through pattern as the other string properties, with no
            ' link to MLQK, MLQKmn, MLQKmx or MLQKav.
            _MLQKvr = value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields take their type defaults: 0 for the numeric fields and Nothing for the
    ''' strings.
    ''' </summary>
    Private _ID As Long
    ''' <summary>
    ''' The Long fields cover up to 9,223,372,036,854,775,807, while the Integer fields that follow
    ''' stop at 2,147,483,647.
    ''' </summary>
    Private _CallID As Long
    Private _cdrRecordType As Integer
    Private _globalCallID_callManagerId As Integer
    Private _globalCallId_callId As Integer
    Private _nodeId As Integer
    Private _callIdentifier As Integer
    Private _directoryNumber As Integer
    Private _dateTimeStamp As Integer
    Private _numberPacketsSent As Integer
    Private _numberOctetsSent As Integer
    Private _numberPacketsReceived As Integer
    Private _numberOctetsReceived As Integer
    Private _numberPacketsLost As Integer
    Private _jitter As Integer
    Private _latency As Integer
    ''' <summary>
    ''' The string fields start as Nothing, so a freshly created record reads Nothing here rather
    ''' than an empty string.
    ''' </summary>
    Private _pkid As String
    Private _directoryNumberPartition As String
    Private _deviceName As String
    Private _globalCallId_ClusterId As String
    Private _CCR As String
    Private _ICR As String
    Private _ICRmx As String
    Private _CS As String
    Private _SCS As String
    Private _MLQK As String
    Private _MLQKmn As String
    Private _MLQKmx As String
    Private _MLQKav As String
    ''' <summary>
    ''' No constructor and no Equals or GetHashCode override is declared. Each New CmrRecord
    ''' therefore starts with all defaults, and two records holding identical values still compare
    ''' unequal because the comparison is by reference.
    ''' </summary>
    Private _MLQKvr As String

End Class
