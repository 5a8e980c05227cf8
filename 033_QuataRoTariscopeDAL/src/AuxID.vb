' Holds one auxiliary identifier row for an abonent: the abonent, a PBX, a telephone type and a
' description. Instances are filled either through the properties or by passing a positioned data
' record to the constructor, which hands it to Read.
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class AuxID
	Inherits EntityBase

	Private _AbonentID As Integer

	Private _AuxID As String

	Private _TelephoneType As String

	Private _Description As String

	Private _PBXID As Integer

	Public Property AbonentID() As Integer
		Get
			Return Me._AbonentID
		End Get
		Set(ByVal Value As Integer)
			Me._AbonentID = Value
		End Set
	End Property

	''' <summary>
	''' Exposes the value of the AuxID column; the backing field keeps that name even though the
	''' property does not.
	''' </summary>
	Public Property fb() As String
		Get
			Return Me._AuxID
		End Get
		Set(ByVal Value As String)
			Me._AuxID = Value
		End Set
	End Property

	Public Property TelephoneType() As String
		Get
			Return Me._TelephoneType
		End Get
		Set(ByVal Value As String)
			Me._TelephoneType = Value
		End Set
	End Property

	Public Property Description() As String
		Get
			Return Me._Description
		End Get
		Set(ByVal Value As String)
			Me._Description = Value
		End Set
	End Property

	Public Property PBXID() As Integer
		Get
			Return Me._PBXID
		End Get
		Set(ByVal Value As Integer)
			Me._PBXID = Value
		End Set
	End Property

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal rs As IDataRecord)
		Me.Read(rs)
	End Sub

	''' <summary>
	''' Lets the base class read its own columns first, then copies five named columns from the
	''' record's current row.
	''' </summary>
	Friend Overrides Sub Read(ByVal rs As IDataRecord)

		MyBase.Read(rs)

		Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
		Me.fb = DataReader.GetStringValue(rs, "AuxID")
		Me.Description = DataReader.GetStringValue(rs, "Description")
		Me.PBXID = DataReader.GetInt32Value(rs, "PBXID")
		Me.TelephoneType = DataReader.GetStringValue(rs, "TelephoneType")

	End Sub


End Class
