''' <summary>
''' Holds one call record as a serializable data object. Both constructors set Unknown record type
''' and direction, empty strings for the auxiliary, number and code fields, and normal call clearing
''' as the terminate reason, but leave Originator and Terminator as Nothing. DetectCallDirection
''' later sets the direction from two flags.
''' </summary>
<Serializable>
Public Class CallItem

    Public ID As Long
    Public RecordType As RecordTypeEnum
    Public CallDateTime As Date
    Public CallDirection As CallDirection

    Public Originator As String
    Public OriginatorAux As String
    Public DNIS As String
    Public CLID As String

    Public Dialnumber As String
    Public Terminator As String
    Public TerminatorAux As String

    ''' <summary>
    ''' Nullable, so Nothing means no cost has been set, which stays distinct from a cost of zero.
    ''' </summary>
    Public Cost As Decimal?
    Public CallType As EnumCallType = EnumCallType.Unknown
    Public AuthCode As String
    Public ProjectCode As String
    Public TerminateReason As EnumTerminateReason


    Public RingTimeSeconds As Integer
    Public HoldTimeSeconds As Integer
    Private _CallDurationSeconds As Integer


    Public ParentCallID As Long?
    Public PBXID As Integer


    Public RawData As Object


    Public Sub New()
        ' Passes 0 to the ID overload, so a parameterless instance gets ID 0 and the same
        ' defaults.
        Me.New(0L)
    End Sub

    Public Sub New(ID As Long)
        Me.ID = ID
        Me.RecordType = RecordTypeEnum.Unknown
        Me.CallDirection = QuataRo.Tariscope.Common.CallDirection.Unknown
        Me.OriginatorAux = ""
        Me.TerminatorAux = ""
        Me.Dialnumber = ""
        Me.CLID = ""
        Me.DNIS = ""
        Me.AuthCode = ""
        Me.ProjectCode = ""
        Me.TerminateReason = EnumTerminateReason.NormalCallClearing
    End Sub


    Public Property CallDurationSeconds() As Integer
        Get
            Return Me._CallDurationSeconds
        End Get
        Set(value As Integer)
            Me._CallDurationSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' The four flag pairs map as: both internal gives Internal, internal to external gives
    ''' Outgoing, both external gives Transit, and the remaining case (external to internal) falls
    ''' to the Else branch as Incoming.
    ''' </summary>
    Public Sub DetectCallDirection(IsOriginatorExternal As Boolean, IsTerminatorExternal As Boolean)
        If Not IsOriginatorExternal AndAlso Not IsTerminatorExternal Then
            Me.CallDirection = QuataRo.Tariscope.Common.CallDirection.Internal
        ElseIf Not IsOriginatorExternal AndAlso IsTerminatorExternal Then
            Me.CallDirection = QuataRo.Tariscope.Common.CallDirection.Outgoing
        ElseIf IsOriginatorExternal AndAlso IsTerminatorExternal Then
            Me.CallDirection = QuataRo.Tariscope.Common.CallDirection.Transit
        Else
            Me.CallDirection = QuataRo.Tariscope.Common.CallDirection.Incoming
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' Originator or Terminator left as Nothing appears as empty text, so an unset party gives
        ' output such as "CallID: 5, RecordType=Unknown, -".
        Return String.Format("CallID: {0}, RecordType={1}, {2}-{3}", Me.ID, Me.RecordType.ToString(), Me.Originator, Me.Terminator)
    End Function

End Class
