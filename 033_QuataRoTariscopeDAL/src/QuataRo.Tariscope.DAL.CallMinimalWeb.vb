' Works like CallMinimal but is marked Serializable. It stores CallTypeName as an ordinary
' settable value instead of computing it on each read. It adds string forms of the call date/time
' and duration. The reader constructor localizes the name right after reading CallType, and it
' picks LineUsed from Originator or Terminator by call type.
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Tariscope.Common

<Serializable, System.Reflection.Obfuscation(Exclude:=True)>
Public Class CallMinimalWeb
    Public Property ID As Long
    ''' <summary>
    ''' Changing CallType later does not refresh CallTypeName.
    ''' </summary>
    Public Property CallType As EnumCallType

    ''' <summary>
    ''' This initializer runs before any constructor body, while CallType still has its default
    ''' value, so it localizes the default type. The reader constructor overwrites it, but the
    ''' parameterless one leaves it unless the caller sets it.
    ''' </summary>
    Public Property CallTypeName As String = EnumLocalizer.EnumDataSource(Of EnumCallType).Localize(CallType)
    Public Property CallDateTime As Date
    Public ReadOnly Property CallDate As Date
        Get
            Return CallDateTime.Date
        End Get
    End Property
    Public ReadOnly Property CallTime As TimeSpan
        Get
            Return CallDateTime.TimeOfDay
        End Get
    End Property
    Public ReadOnly Property CallDateTimeStr As String
        Get
            ' Formatted with the current culture's default date and time format.
            Return CallDateTime.ToString
        End Get
    End Property
    Public Property CallSeconds As Integer
    Public ReadOnly Property CallDuration As TimeSpan
        Get
            Return TimeSpan.FromSeconds(CallSeconds)
        End Get
    End Property
    Public ReadOnly Property CallDurationStr As String
        Get
            ' For example, 3725 seconds gives "01:02:05".
            Return TimeSpan.FromSeconds(CallSeconds).ToString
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
    ''' The reader must already be positioned on a row that contains all the named columns.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)

        Me.ID = DataReader.GetInt32Value(rs, "ID")
        Me.CallType = DataReader.GetInt32Value(rs, "CallType")
        ' Must follow the CallType assignment, because it localizes the value just read.
        Me.CallTypeName = EnumLocalizer.EnumDataSource(Of EnumCallType).Localize(Me.CallType)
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
        ' Outgoing calls read Originator, and all other types, incoming included, read
        ' Terminator.
        If CallType = EnumCallType.Incoming Then
            Me.LineUsed = DataReader.GetStringValue(rs, "Terminator")
        ElseIf Me.CallType = EnumCallType.Outgoing Then
            Me.LineUsed = DataReader.GetStringValue(rs, "Originator")

        Else
            Me.LineUsed = DataReader.GetStringValue(rs, "Terminator")
        End If

    End Sub
End Class
