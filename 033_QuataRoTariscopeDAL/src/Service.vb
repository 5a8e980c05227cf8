' Service holds the settings of one billing service as a plain entity with a backing field per
' property. The SqlDataReader constructor fills it from the reader's current row: it calls the
' base EntityBase.Read first, then copies each named column into the property of the same name.
' Both constructors start PeriodEvery at 1. In the reader constructor that start value is then
' replaced by the column value. ToString returns Name, so any control or string conversion that
' lists Service objects shows the service name.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(exclude:=True)>
Public Class Service
    Inherits EntityBase

    Public Const Empty As Integer = 1

    Private _Name As String
    Private _CurrencyID As Integer
    Private _Code As String
    Private _Description As String
    ''' <summary>
    ''' Holds whatever integer the Period column held, converted by CType. CType does not check the
    ''' number against the enum's members, so a value with no matching member is kept as it is.
    ''' </summary>
    Private _Period As ServicePeriodEnum
    Private _TarifID As Integer
    Private _MultiplyDNs As Boolean
    Private _AlignToPeriod As Boolean
    Private _AssumeMonthFee As Boolean
    Private _NoNegativeCharge As Boolean
    Private _RespectDamages As Boolean
    Private _RequireDN As Boolean
    Private _PostPaid As Boolean
    Private _Active As Boolean
    Private _UseDateModifiers As Boolean
    ''' <summary>
    ''' The field itself starts at the Integer default of 0. Each constructor sets it to 1 before
    ''' anything else, so no Service object is left at 0 unless a caller or the Period column
    ''' supplies 0.
    ''' </summary>
    Private _PeriodEvery As Integer

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Public Property CurrencyID As Integer
        Get
            Return _CurrencyID
        End Get
        Set(value As Integer)
            _CurrencyID = value
        End Set
    End Property
    Public Property Code As String
        Get
            Return _Code
        End Get
        Set(value As String)
            _Code = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property
    Public Property Period As ServicePeriodEnum
        Get
            Return _Period
        End Get
        Set(value As ServicePeriodEnum)
            _Period = value
        End Set
    End Property
    Public Property TarifID As Integer
        Get
            Return _TarifID
        End Get
        Set(value As Integer)
            _TarifID = value
        End Set
    End Property
    Public Property MultiplyDNs As Boolean
        Get
            Return _MultiplyDNs
        End Get
        Set(value As Boolean)
            _MultiplyDNs = value
        End Set
    End Property
    Public Property AlignToPeriod As Boolean
        Get
            Return _AlignToPeriod
        End Get
        Set(value As Boolean)
            _AlignToPeriod = value
        End Set
    End Property
    Public Property AssumeMonthFee As Boolean
        Get
            Return _AssumeMonthFee
        End Get
        Set(value As Boolean)
            _AssumeMonthFee = value
        End Set
    End Property
    Public Property NoNegativeCharge As Boolean
        Get
            Return _NoNegativeCharge
        End Get
        Set(value As Boolean)
            _NoNegativeCharge = value
        End Set
    End Property
    Public Property RespectDamages As Boolean
        Get
            Return _RespectDamages
        End Get
        Set(value As Boolean)
            _RespectDamages = value
        End Set
    End Property
    Public Property RequireDN As Boolean
        Get
            Return _RequireDN
        End Get
        Set(value As Boolean)
            _RequireDN = value
        End Set
    End Property
    Public Property PostPaid As Boolean
        Get
            Return _PostPaid
        End Get
        Set(value As Boolean)
            _PostPaid = value
        End Set
    End Property
    Public Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
        End Set
    End Property
    Public Property UseDateModifiers As Boolean
        Get
            Return _UseDateModifiers
        End Get
        Set(value As Boolean)
            _UseDateModifiers = value
        End Set
    End Property
    Public Property PeriodEvery As Integer
        Get
            Return _PeriodEvery
        End Get
        Set(value As Integer)
            _PeriodEvery = value
        End Set
    End Property

    ''' <summary>
    ''' A service built in code rather than loaded starts with PeriodEvery 1 and every flag False.
    ''' </summary>
    Public Sub New()
        Me.PeriodEvery = 1
    End Sub
    ''' <summary>
    ''' The reader must already be on a row, meaning its Read call returned True. Base fields are
    ''' read before this class's columns, and every column named below must be present in the result
    ''' set.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        ' This start value is overwritten by the PeriodEvery column read at the end of this
        ' constructor.
        Me.PeriodEvery = 1
        MyBase.Read(rs)
        Name = DataReader.GetStringValue(rs, "Name")
        Description = DataReader.GetStringValue(rs, "Description")
        CurrencyID = DataReader.GetInt32Value(rs, "CurrencyID")
        Code = DataReader.GetStringValue(rs, "Code")
        Period = CType(DataReader.GetInt32Value(rs, "Period"), ServicePeriodEnum)
        TarifID = DataReader.GetInt32Value(rs, "TarifID")
        MultiplyDNs = DataReader.GetBooleanValue(rs, "MultiplyDNs")
        AlignToPeriod = DataReader.GetBooleanValue(rs, "AlignToPeriod")
        AssumeMonthFee = DataReader.GetBooleanValue(rs, "AssumeMonthFee")
        NoNegativeCharge = DataReader.GetBooleanValue(rs, "NoNegativeCharge")
        RespectDamages = DataReader.GetBooleanValue(rs, "RespectDamages")
        RequireDN = DataReader.GetBooleanValue(rs, "RequireDN")
        PostPaid = DataReader.GetBooleanValue(rs, "PostPaid")
        Active = DataReader.GetBooleanValue(rs, "Active")
        UseDateModifiers = DataReader.GetBooleanValue(rs, "UseDateModifiers")
        PeriodEvery = DataReader.GetInt32Value(rs, "PeriodEvery")
    End Sub
    ''' <summary>
    ''' Returns Name unchanged, so a service whose Name was never set converts to Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
