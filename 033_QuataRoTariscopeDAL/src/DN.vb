Imports System.Reflection
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Represents DN object
''' </summary>
''' <remarks></remarks>
<Obfuscation(Exclude:=True)> _
Public Class DN
  Inherits EntityBase

  Private _AbonentID As Integer

  ''' <summary>
  ''' Gets or sets Abonent ID
  ''' </summary>
  Public Property AbonentID() As Integer
    Get
      Return _AbonentID
    End Get
    Set(ByVal value As Integer)
      _AbonentID = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets DN
  ''' </summary>
  Public Property fc() As String
    Get
      ' Read fills this from the DN column, and Save sends it as @dn.
      Return _DN
    End Get
    Set(ByVal value As String)
      _DN = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets IsPrimary flag
  ''' </summary>
  Public Property IsPrimary() As Boolean
    Get
      Return _IsPrimary
    End Get
    Set(ByVal value As Boolean)
      _IsPrimary = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets Description
  ''' </summary>
  Public Property Description() As String
    Get
      Return _Description
    End Get
    Set(ByVal value As String)
      _Description = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets Active From
  ''' </summary>
  Public Property FromDate() As Date?
    Get
      Return _FromDate
    End Get
    Set(ByVal value As Date?)
      _FromDate = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets Active To
  ''' </summary>
  Public Property ToDate() As Date?
    Get
      Return _ToDate
    End Get
    Set(ByVal value As Date?)
      _ToDate = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets FromTime
  ''' </summary>
  Public Property FromTime() As Date?
    Get
      Return _FromTime
    End Get
    Set(ByVal value As Date?)
      _FromTime = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets ToTime
  ''' </summary>
  Public Property ToTime() As Date?
    Get
      Return _ToTime
    End Get
    Set(ByVal value As Date?)
      _ToTime = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets Extension Plane ID
  ''' </summary>
  Public Property AbonentPlaneID() As Integer?
    Get
      Return _AbonentPlaneID
    End Get
    Set(ByVal value As Integer?)
      _AbonentPlaneID = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets PBX ID
  ''' </summary>
  Public Property PbxId() As Integer
    Get
      Return _PbxId
    End Get
    Set(ByVal value As Integer)
      _PbxId = value
    End Set
  End Property

  Public Property NumberType() As Integer
    Get
      Return _NumberType
    End Get
    Set(ByVal value As Integer)
      _NumberType = value
    End Set
  End Property

  Public Property Address() As String
    Get
      Return _Address
    End Get
    Set(ByVal value As String)
      _Address = value
    End Set
  End Property

  Public Property ServicesCount() As Integer
    Get
      Return _ServicesCount
    End Get
    Set(ByVal value As Integer)
      _ServicesCount = value
    End Set
  End Property

  Private _DN As String
  Private _IsPrimary As Boolean
  Private _Description As String
  Private _FromDate As Date?
  Private _ToDate As Date?
  Private _FromTime As Date?
  Private _ToTime As Date?
  Private _AbonentPlaneID As Integer?
  Private _PbxId As Integer
  Private _NumberType As Integer
  Private _Address As String
  Private _ServicesCount As Integer

  ''' <summary>
  ''' Creates new instance of <see cref="DN"></see> object
  ''' </summary>
  Public Sub New()
    ' Starts as an empty string rather than Nothing.
    fc = String.Empty
  End Sub

  ''' <summary>
  ''' Creates new instance of <see cref="DN"></see> object
  ''' </summary>
  Public Sub New(ByVal rs As IDataRecord)
    MyBase.New()
    fc = String.Empty
    Read(rs)
  End Sub

  ''' <summary>
  ''' Reads info from records
  ''' </summary>
  Friend Overrides Sub Read(ByVal rs As IDataRecord)
    ' A Nothing record leaves the defaults in place, with fc empty.
    If rs Is Nothing Then Exit Sub
    MyBase.Read(rs)
    AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
    fc = DataReader.GetStringValue(rs, "DN")
    IsPrimary = DataReader.GetBooleanValue(rs, "IsPrimary")
    Description = DataReader.GetStringValue(rs, "Description")
    ' FromTime, ToTime, Address and ServicesCount are not read here and keep their defaults.
    FromDate = DataReader.GetNullableDate(rs, "FromDate")
    ToDate = DataReader.GetNullableDate(rs, "ToDate")
    AbonentPlaneID = DataReader.GetInt32Value(rs, "AbonentPlaneID")
    PbxId = DataReader.GetInt32Value(rs, "PbxId")
    NumberType = DataReader.GetInt32Value(rs, "NumberType")
  End Sub

  Public ReadOnly Property FromDateValue() As Date
    Get
      ' A missing start falls back to Abonents.MinConnectDate, the same default FindExistingDn
      ' uses, so an open start compares as unbounded.
      Return FromDate.GetValueOrDefault(Abonents.MinConnectDate)
    End Get
  End Property

  Public ReadOnly Property ToDateValue() As Date
    Get
      ' A missing end falls back to Abonents.MaxDisconnectDate.
      Return ToDate.GetValueOrDefault(Abonents.MaxDisconnectDate)
    End Get
  End Property

  Public Function ToAbonentObject() As Abonent
    ' Dates stay nullable, and a missing plane ID becomes 0.
    Return New Abonent With { _
      .AbonentID = AbonentID, _
      .FirstDN = fc, _
      .Description = Description, _
      .ConnectDate = FromDate, _
      .DisconnectDate = ToDate, _
      .AbonentPlaneID = AbonentPlaneID.GetValueOrDefault(0), _
      .PBXID = PbxId _
      }
  End Function

  Public Overrides Function ToString() As String
    ' Never returns Nothing, even if fc was set to Nothing.
    Return If(fc, String.Empty)
  End Function

End Class
