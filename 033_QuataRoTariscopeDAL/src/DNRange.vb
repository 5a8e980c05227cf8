' Holds one number range on a PBX, with its bounds kept both as numbers and as text, plus a type,
' a name and the inherited base fields. The record constructor hands the row to Read, which fills
' every property, and ToString gives the name for display.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports System.Reflection

Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Represents Extension Plane object
''' </summary>
''' <remarks></remarks>
<Serializable> <Obfuscation(Exclude:=True)> _
Public Class DNRange
  Inherits EntityBase

  Private _PBXID As Integer

  ''' <summary>
  ''' Lower bound as a number, filled from the FromBinary column; FromStr holds the bound as text
  ''' from the From column.
  ''' </summary>
  Private _FromDN As Long

  ''' <summary>
  ''' Upper bound as a number from the ToBinary column; ToStr holds it as text from the To column.
  ''' </summary>
  Private _ToDN As Long

  Private _FromStr As String

  Private _ToStr As String

  Private _Type As Integer

  Private _Name As String

  ''' <summary>
  ''' Gets or sets PBX ID
  ''' </summary>
  Public Property PBXID() As Integer
    Get
      Return _PBXID
    End Get
    Set(ByVal value As Integer)
      _PBXID = value
    End Set
  End Property

  Public Property FromDN() As Long
    Get
      Return _FromDN
    End Get
    Set(ByVal value As Long)
      _FromDN = value
    End Set
  End Property

  Public Property ToDN() As Long
    Get
      Return _ToDN
    End Get
    Set(ByVal value As Long)
      _ToDN = value
    End Set
  End Property


  Public Property FromStr() As String
    Get
      Return _FromStr
    End Get
    Set(ByVal value As String)
      _FromStr = value
    End Set
  End Property

  Public Property ToStr() As String
    Get
      Return _ToStr
    End Get
    Set(ByVal value As String)
      _ToStr = value
    End Set
  End Property

  Public Property Type() As Integer
    Get
      Return _Type
    End Get
    Set(ByVal value As Integer)
      _Type = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets Extension Plane name
  ''' </summary>
  Public Property Name() As String
    Get
      Return _Name
    End Get
    Set(ByVal value As String)
      _Name = value
    End Set
  End Property

  ''' <summary>
  ''' Creates new instance of <see cref="DNRange"></see> object
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Creates new instance of <see cref="DNRange"></see> object
  ''' </summary>
  Public Sub New(ByVal rs As IDataRecord)
    Read(rs)
  End Sub

  ''' <summary>
  ''' Returns Name unchanged, so a range read without a name gives Nothing here.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Name
  End Function

  Friend Overrides Sub Read(ByVal rs As IDataRecord)
    ' Base fields are read first; each property below then comes from a column looked up by name
    ' rather than by position.
    MyBase.Read(rs)

        Type = DataReader.GetInt32Value(rs, "Type")
        PBXID = DataReader.GetInt32Value(rs, "PBXID")
        FromDN = DataReader.GetInt64Value(rs, "FromBinary")
        ToDN = DataReader.GetInt64Value(rs, "ToBinary")
        FromStr = DataReader.GetStringValue(rs, "From")
        ToStr = DataReader.GetStringValue(rs, "To")
        Name = DataReader.GetStringValue(rs, "Name")
  End Sub

End Class
