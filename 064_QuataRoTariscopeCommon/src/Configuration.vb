''' <summary>
''' Serializable data carriers for telephony call handling: event arguments that wrap a changed
''' connection, a flat call record for export, a call limiting option and a tariff record.
''' CallLimitingOption.GetDurationLeft is where two of them meet: it reads the Tarif and RoundTo
''' values of a TarifValues to turn the remaining credit into the seconds a call may still last.
''' </summary>
<Serializable()>
Public Class TelephonyConnectionChangeEventArgs
    Inherits EventArgs

    Private _Connection As TelephonyConnection

    Public Property Connection() As TelephonyConnection
        Get
            Return _Connection
        End Get
        Set(value As TelephonyConnection)
            _Connection = value
        End Set
    End Property

    ''' <summary>
    ''' Connection must be set before this is called, because the text comes straight from the
    ''' wrapped connection.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Connection.ToString()
    End Function

End Class

<Serializable()>
Public Class CallItemExport
    ''' <summary>
    ''' Every string starts empty rather than Nothing, so ToString and exporters can use them
    ''' directly. Datetime is not assigned and stays at Date's default value.
    ''' </summary>
    Public Sub New()
        CallType = 0
        CLID = ""
        Cost = 0
        Dialnumber = ""
        DN = ""
        DurationSeconds = 0
        FromPlace = ""
        FromSubscriber = ""
        ID = 0
        NumberA = ""
        NumberB = ""
        Originator = ""
        Terminator = ""
        ToPlace = ""
        ToSubscriber = ""
    End Sub

    Public Property CallType As Integer
    Public Property CLID As String
    Public Property Cost As Decimal
    Public Property Datetime As Date
    Public Property Dialnumber As String
    Public Property DN As String
    Public Property DurationSeconds As Integer
    Public Property FromPlace As String
    Public Property FromSubscriber As String
    Public Property ID As Long
    Public Property NumberA As String
    Public Property NumberB As String
    Public Property Originator As String
    Public Property Terminator As String
    Public Property ToPlace As String
    Public Property ToSubscriber As String

    Public Overrides Function ToString() As String
        Try
            Return String.Format("{0}: {1} From {2} ({3},{4}) to {5} ({6},{7}) Duration {8}, Charge {9} ",
                                 ID, Datetime, NumberA, FromPlace, FromSubscriber, NumberB, ToPlace, ToSubscriber,
                                 DurationSeconds, Cost)
        Catch ex As Exception
            Return "unknown"
        End Try
    End Function
End Class

<Serializable>
Public Class CallLimitingOption
    Public Property LimitType As RealtimeLimitingType
    Public Property RestrictCredit As Decimal
    Public Property InitialDebit As Decimal
    Public Property CategoryId As Integer?
    Public Property RestrictionCategoryID As Integer?

    Public Sub New()
    End Sub

    ''' <summary>
    ''' For a balance limit, the balance is stored as InitialDebit and the ceiling RestrictCredit is
    ''' zero.
    ''' </summary>
    Public Sub New(Balance As Decimal)
        LimitType = RealtimeLimitingType.Balance
        RestrictCredit = 0
        InitialDebit = Balance
    End Sub

    Public Sub New(limitingType As RealtimeLimitingType)
        LimitType = limitingType
    End Sub

    ''' <summary>
    ''' Money limits give seconds left as (RestrictCredit - (InitialDebit + CurrentCost)) / Tarif *
    ''' 60, plus the seconds to the next RoundTo step. For example, with RestrictCredit 10,
    ''' InitialDebit 2, cost 3, Tarif 1, RoundTo 60 and duration 90, the result is 300 + 30 = 330.
    ''' </summary>
    Public Function GetDurationLeft(CurrentCost As Decimal, Tarif As TarifValues,
                                    CurrentDuration As Integer) As Integer
        Dim result As Integer
        Dim credit As Decimal = InitialDebit
        If LimitType = RealtimeLimitingType.Balance _
        OrElse LimitType = RealtimeLimitingType.CallCategoryMoney _
        OrElse LimitType = RealtimeLimitingType.SingleCallMoney Then
            credit += CurrentCost
            ' A zero tariff means the call never runs out of money, so the time left is unlimited.
            If Tarif.Tarif = 0 Then
                result = Integer.MaxValue
            Else
                ' Convert.ToInt32 rounds the Decimal to the nearest integer, sending halves to the
                ' even value.
                result = Convert.ToInt32((RestrictCredit - credit) / Tarif.Tarif * 60) +
                         (Tarif.RoundTo - (CurrentDuration Mod Tarif.RoundTo))
            End If

        ElseIf LimitType = RealtimeLimitingType.CallCategoryDuration _
        OrElse LimitType = RealtimeLimitingType.SingleCallDuration Then
            ' Duration limits count in the same units as CurrentDuration. For example,
            ' RestrictCredit 300, InitialDebit 60 and CurrentDuration 100 give 140.
            credit += CurrentDuration
            result = Convert.ToInt32(RestrictCredit - credit)
        Else
            ' Any other limit type leaves no time.
            result = 0
        End If
        Return result
    End Function

    Public Overrides Function ToString() As String
        ' RestrictionCategoryID is not part of this text.
        Return String.Format("LimitType: {0} -- Credit: {1}, Initial debit:{2}, Category: {3}", Me.LimitType,
                             Me.RestrictCredit, Me.InitialDebit, Me.CategoryId)
    End Function
End Class

<Serializable>
Public Class TarifValues
    Public Sub New()
    End Sub

    Public Property ID As Integer
    Public Property TarifID As Integer
    Public Property PlaneID As Integer
    Public Property RecDate As Date?
    Public Property CurrencyID As Integer
    ''' <summary>
    ''' GetDurationLeft treats this as the price of 60 seconds and treats zero as free.
    ''' </summary>
    Public Property Tarif As Decimal
    ''' <summary>
    ''' Billing step in seconds; GetDurationLeft adds the part of the current step still unused.
    ''' </summary>
    Public Property RoundTo As Short
    Public Property FreeSeconds As Long
    Public Property SubstractSeconds As Long
    Public Property [RoundCostTo] As Byte
    Public Property ConnectionCostBefore As Decimal
    Public Property ConnectionCostAfter As Decimal
    Public Property ConnectionCostBound As Decimal
    Public Property [RoundDurationDown] As Boolean
    Public Property [RoundCostDown] As Boolean
    Public Property [RoundFirstMinute] As Boolean
    Public Property [NoAccounts] As Boolean
    Public Property [AccountsDescription] As String
    Public Property [AccountsDNs] As Boolean
    Public Property [MinimumDuration] As Integer
    Public Property [Stages] As Integer
End Class
