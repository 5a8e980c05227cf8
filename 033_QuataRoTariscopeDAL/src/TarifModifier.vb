Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Holds one tariff modifier row: a tariff ID, a day type, a time window, a rate and a minimum
''' cost. The record constructor passes its data record to Read, which lets the base entity fill its
''' own fields before it sets these six from the same record. The parameterless constructor leaves
''' everything at zero until the properties are set.
''' </summary>
<System.Reflection.Obfuscation(exclude:=True)>
Public Class TarifModifier
    Inherits EntityBase
    ''' <summary>
    ''' These are plain backing fields, and the properties store any value unchanged, so nothing
    ''' stops TimeFrom from exceeding TimeTo or a negative cost.
    ''' </summary>
    Private _TarifID As Integer
    Private _DayType As Integer
    Private _TimeFrom As Integer
    Private _TimeTo As Integer
    Private _Tarif As Decimal
    Private _MinimumCost As Decimal

    Public Property TarifID As Integer
        Get
            Return _TarifID
        End Get
        Set(value As Integer)
            _TarifID = value
        End Set
    End Property
    Public Property DayType As Integer
        Get
            Return _DayType
        End Get
        Set(value As Integer)
            _DayType = value
        End Set
    End Property
    Public Property TimeFrom As Integer
        Get
            Return _TimeFrom
        End Get
        Set(value As Integer)
            _TimeFrom = value
        End Set
    End Property
    Public Property TimeTo As Integer
        Get
            Return _TimeTo
        End Get
        Set(value As Integer)
            _TimeTo = value
        End Set
    End Property
    Public Property Tarif As Decimal
        Get
            Return _Tarif
        End Get
        Set(value As Decimal)
            _Tarif = value
        End Set
    End Property
    Public Property MinimumCost As Decimal
        Get
            Return _MinimumCost
        End Get
        Set(value As Decimal)
            _MinimumCost = value
        End Set
    End Property
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Takes an IDataRecord rather than a SqlDataReader, so any data record with these columns can
    ''' build it.
    ''' </summary>
    Public Sub New(rs As IDataRecord)
        ' Read is overridable, so a derived type's override runs here, during construction.
        Read(rs)
    End Sub
    ''' <summary>
    ''' Friend override of the base read. Base fields are filled first, then the modifier columns
    ''' from the same record.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        ' Values are looked up by column name, so the record needs these names but not any
        ' particular column order.
        TarifID = DataReader.GetInt32Value(rs, "TarifID")
        DayType = DataReader.GetInt32Value(rs, "DayType")
        TimeFrom = DataReader.GetInt32Value(rs, "TimeFrom")
        TimeTo = DataReader.GetInt32Value(rs, "TimeTo")
        Tarif = DataReader.GetDecimalValue(rs, "Tarif")
        MinimumCost = DataReader.GetDecimalValue(rs, "MinimumCost")
    End Sub
End Class
