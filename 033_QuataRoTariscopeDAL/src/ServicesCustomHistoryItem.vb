' ServicesCustomHistoryItem is one row of an abonent's custom fee history for one service.
' ServicesCustomHistory creates it from a reader in Details and Load. AddFirst changes its
' IsFactor and Factor, and the object is passed back to Save by ID. The reader constructor fills
' the base fields first and then the named columns.
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

<System.Reflection.Obfuscation(exclude:=True)>
Public Class ServicesCustomHistoryItem
    Inherits EntityBase
    Private _AbonentID As Integer
    Private _ServiceID As Integer
    Private _FeeAmount As Decimal
    Private _FromDate As Date
    ''' <summary>
    ''' Kept as an Integer rather than a Boolean. AddFirst sets it to 1, together with Factor 1, on
    ''' the baseline row.
    ''' </summary>
    Private _IsFactor As Integer
    Private _Factor As Decimal
    ''' <summary>
    ''' AddFirst's hidden baseline row carries 1 here, while entries created by Add carry 0. Load
    ''' shows rows with 1 only when invisible rows are asked for.
    ''' </summary>
    Private _Invisible As Integer

    Public Property AbonentID As Integer
        Get
            Return _AbonentID
        End Get
        Set(value As Integer)
            _AbonentID = value
        End Set
    End Property
    Public Property ServiceID As Integer
        Get
            Return _ServiceID
        End Get
        Set(value As Integer)
            _ServiceID = value
        End Set
    End Property
    Public Property FeeAmount As Decimal
        Get
            Return _FeeAmount
        End Get
        Set(value As Decimal)
            _FeeAmount = value
        End Set
    End Property
    Public Property FromDate As Date
        Get
            Return _FromDate
        End Get
        Set(value As Date)
            _FromDate = value
        End Set
    End Property
    Public Property IsFactor As Integer
        Get
            Return _IsFactor
        End Get
        Set(value As Integer)
            _IsFactor = value
        End Set
    End Property
    Public Property Factor As Decimal
        Get
            Return _Factor
        End Get
        Set(value As Decimal)
            _Factor = value
        End Set
    End Property
    Public Property Invisible As Integer
        Get
            Return _Invisible
        End Get
        Set(value As Integer)
            _Invisible = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its type default, including a FromDate of Date's default value.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The reader must already be on a row, and every named column must exist in its result set.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        MyBase.Read(rs)
        AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        ServiceID = DataReader.GetInt32Value(rs, "ServiceID")
        FeeAmount = DataReader.GetDecimalValue(rs, "FeeAmount")
        Factor = DataReader.GetDecimalValue(rs, "Factor")
        FromDate = DataReader.GetDate(rs, "FromDate")
        IsFactor = DataReader.GetInt32Value(rs, "IsFactor")
        Invisible = DataReader.GetInt32Value(rs, "Invisible")
    End Sub
End Class
