' Maps one row of a call query to a flat object by column name. It exposes derived views of the
' stored values: the date and time parts, the duration built from the seconds, and a localized
' call type name. The localized name comes from one converter shared by all instances and is
' computed each time it is read. The reader constructor also picks which column becomes LineUsed
' according to the call type it has just read.
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Tariscope.Common

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class CallMinimal
    Public Property ID As Long
    Public Property CallType As EnumCallType
    ''' <summary>
    ''' Built once for the class and shared by every instance. Because CallTypeName asks it on each
    ''' read, the name always reflects the current CallType.
    ''' </summary>
    Private Shared converter As EnumConverter = New EnumLocalizer.EnumTypeConverter(GetType(EnumCallType))
    Public ReadOnly Property CallTypeName As String
        Get
            Return converter.ConvertToString(CallType)
        End Get
    End Property
    Public Property CallDateTime As Date
    Public ReadOnly Property CallDate As Date
        Get
            ' Drops the time of day, keeping midnight of the same date.
            Return CallDateTime.Date
        End Get
    End Property
    Public ReadOnly Property CallTime As TimeSpan
        Get
            Return CallDateTime.TimeOfDay
        End Get
    End Property
    Public Property CallSeconds As Integer
    Public ReadOnly Property CallDuration As TimeSpan
        Get
            ' For example, 125 seconds gives 00:02:05.
            Return TimeSpan.FromSeconds(CallSeconds)
        End Get
    End Property
    Public Property NumberA As String

    Public Property NumberB As String

    Public Property FromTelephone As String
    Public Property ToTelephone As String

    Public Property FromAbonent As String
    Public Property ToAbonent As String

    Public Property Cost As Decimal

    Public Property CategoryID As Integer
    Public Property CategoryName As String

    Public Property LineUsed As String
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The reader must already be positioned on a row that has every named column.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        ' A 32-bit column value fills a 64-bit ID.
        Me.ID = DataReader.GetInt32Value(rs, "ID")
        ' Relies on VB's implicit Integer-to-enum conversion. CallType must be set before the
        ' LineUsed branch below, which tests it.
        Me.CallType = DataReader.GetInt32Value(rs, "CallType")
        Me.CallDateTime = DataReader.GetDate(rs, "CallDateTime")

        Me.CallSeconds = DataReader.GetInt32Value(rs, "CallSeconds")

        Me.NumberA = DataReader.GetStringValue(rs, "NumberA")
        Me.NumberB = DataReader.GetStringValue(rs, "NumberB")

        Me.FromTelephone = DataReader.GetStringValue(rs, "FromTelephone")
        Me.ToTelephone = DataReader.GetStringValue(rs, "ToTelephone")

        Me.FromAbonent = DataReader.GetStringValue(rs, "FromAbonent")
        Me.ToAbonent = DataReader.GetStringValue(rs, "ToAbonent")

        Me.Cost = DataReader.GetDecimalValue(rs, "Cost")

        Me.CategoryID = DataReader.GetInt32Value(rs, "CategoryID")
        ' Which column fills LineUsed depends on the call type. Outgoing calls read Originator,
        ' and all other types, incoming included, read Terminator.
        If CallType = EnumCallType.Incoming Then
            Me.LineUsed = DataReader.GetStringValue(rs, "Terminator")
        ElseIf Me.CallType = EnumCallType.Outgoing Then
            Me.LineUsed = DataReader.GetStringValue(rs, "Originator")

        Else
            Me.LineUsed = DataReader.GetStringValue(rs, "Terminator")
        End If

    End Sub



End Class
