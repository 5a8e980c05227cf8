' Stores the data for one call leg. Duration is computed from ConnectTime to DisconnectTime, or to
' the current time while DisconnectTime is unset. Cost is built from Duration and the Tarif rules.
' DurationLeft passes the current cost, tariff and duration to every limiting option and returns
' the smallest answer. These values are computed on each read, so they keep growing while the call
' is open.
Imports System.Xml.Serialization

''' <summary>
''' Данные по одному разговору (ребру) (от установки соединения до его разрыва
''' </summary>
<Serializable>
Public Class TelephonyConnection
    Public PbxId As Integer
    Public Tarif As TarifValues
    Public Property CallIdentifier As String
    Public Property ConnectionIdentifier As String
    Public Property ConnectTime As Date?
    Public ReadOnly Property Cost As Decimal
        Get
            Try
                ' For example, Duration 130 and SubstractSeconds 5 give 125. With RoundTo 60 that
                ' rounds up to 180, and at Tarif 1.5 per minute the cost is 4.50. Any exception
                ' thrown here makes the cost 0.
                Dim Calcdur As Long = Duration - Tarif.SubstractSeconds
                ' If the remaining seconds do not exceed FreeSeconds, the call bills as zero.
                ' Otherwise the full count is billed and the free seconds are not deducted.
                If Tarif.FreeSeconds >= Calcdur Then Calcdur = 0
                If Calcdur Mod Tarif.RoundTo > 0 Then Calcdur = (Calcdur \ Tarif.RoundTo + 1) * Tarif.RoundTo
                Return Math.Round(Tarif.Tarif * Calcdur / 60, 2)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public Property Direction As CallDirection
    Public Property DisconnectTime As Date?
    Public ReadOnly Property Duration As Integer
        Get
            If ConnectTime.HasValue Then
                ' CInt rounds the total seconds to the nearest whole number.
                Return CInt((If(DisconnectTime, Date.Now) - ConnectTime.GetValueOrDefault()).TotalSeconds)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Расчет оставшегося для разговора времени
    ''' </summary>
    Public ReadOnly Property DurationLeft As Integer
        Get

            ' A closed call has 0 seconds left. With no limiting options, Integer.MaxValue means
            ' there is no limit.
            If Me.Status = ActiveConnectionStatus.Closed Then Return 0
            If LimitingOptions.Count = 0 Then
                Return Integer.MaxValue
            Else
                ' Cost and duration are read once here, so every option is checked against the
                ' same Date.Now snapshot.
                Dim currentCost = Me.Cost
                Dim currentDuration = Me.Duration
                Return LimitingOptions.Select(Function(x As CallLimitingOption) x.GetDurationLeft(currentCost, Tarif, currentDuration)).Min
            End If
        End Get
    End Property
    Public Property FromAbonentID As Integer
    Public Property FromAbonentName As String
    Public Property FromAbonentPlaneID As Integer
    Public Property FromGateway As String
    Public Property FromTelephone As String
    Public Property FromZoneID As Integer
    ''' <summary>
    ''' This starts as an empty list, so the Count check works on a new instance.
    ''' </summary>
    Public Property LimitingOptions As List(Of CallLimitingOption) = New List(Of CallLimitingOption)
    Public Property NumberA As String
    Public Property NumberB As String
    Public Property StartTime As DateTime
    Public Property Status As ActiveConnectionStatus
    Public Property ToAbonentID As Integer
    Public Property ToAbonentName As String
    Public Property ToGateway As String
    Public Property ToTelephone As String
    Public Property ToZoneID As Integer
    Public Property AuthCode As String
    Public Overrides Function ToString() As String
        Return String.Format("{0}: {1} {2}: {3} - {4} ", StartTime, CallIdentifier, ConnectionIdentifier, NumberA, NumberB)
    End Function
End Class
