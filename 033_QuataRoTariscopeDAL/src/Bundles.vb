' Manages bundles (named sets of services, each with an amount and an optional date range), their
' contents, and the charging of bundles to abonents, all through stored procedures on one shared
' connection. Bundle, ServiceInBundle and ChargedBundle are row objects filled by EntityBase.Read
' overrides. Changes to a charged bundle spread into per-abonent service rows through
' AbonentServices: ChargeService adds rows, UpdateService copies amount and dates, and
' DeactivateService and DeactivateBundle end rows by setting their end date ten minutes in the
' past. Each reader is closed before the next command runs on the same connection, because
' SqlConnection allows only one open reader unless MARS is enabled.
Imports System.Collections.Generic
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

Public Class Bundles
	''' <summary>
	''' The single connection used by every command here, and also handed to AbonentServices.
	''' </summary>
	Private ReadOnly cn As SqlConnection

	Public Sub New(ByVal cn As SqlConnection)
		Me.cn = cn
	End Sub

	Public Shared Function Instance(ByVal cn As SqlConnection) As Bundles
		Return New Bundles(cn)
	End Function

	''' <summary>
	''' The count loop runs only after the Using block has closed the reader. It costs one extra
	''' procedure call per bundle, so three bundles mean four calls. Services stays Nothing on these
	''' bundles; only ServicesCount is filled.
	''' </summary>
	Public Function Load() As List(Of Bundle)
		Dim bundleList = New List(Of Bundle)()
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleslist", True)

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				bundleList.Add(New Bundle(reader))
			Loop
		End Using

		For Each item As Bundle In bundleList
			item.ServicesCount = GetServicesCount(item.ID)
		Next

		Return bundleList
	End Function

	''' <summary>
	''' The loop keeps the last row if the procedure returns several, and Nothing is returned when
	''' it returns none. ServicesCount is taken from the loaded list here, not from the count
	''' procedure.
	''' </summary>
	Public Function Details(ByVal BundleID As Integer) As Bundle
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundledetails", True)
		cmd.Parameters("@bundleID").Value = BundleID

		Dim result As Bundle = Nothing

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				result = New Bundle(reader)
			Loop
		End Using

		If result IsNot Nothing Then
			result.Services = LoadServices(result.ID)
			result.ServicesCount = result.Services.Count
			Return result
		Else
			Return Nothing
		End If

	End Function

	Public Function LoadServices(ByVal BundleID As Integer) As List(Of ServiceInBundle)
		Dim services = New List(Of ServiceInBundle)()
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundlecontent", True)
		cmd.Parameters("@bundleID").Value = BundleID

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				services.Add(New ServiceInBundle(reader))
			Loop
		End Using

		Return services
	End Function

	''' <summary>
	''' If the procedure returns no row, ExecuteScalar gives Nothing and CInt turns that into 0; a
	''' DBNull result would throw instead.
	''' </summary>
	Public Function GetServicesCount(ByVal BundleID As Integer) As Integer
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleservicescount", True)
		cmd.Parameters("@bundleID").Value = BundleID

		Return CInt(cmd.ExecuteScalar())
	End Function


	''' <summary>
	''' Returns whatever the procedure leaves in the command's first parameter after execution.
	''' </summary>
	Public Function Add(ByVal bundle As Bundle) As Integer

		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleadd", True)
		cmd.Parameters("@name").Value = bundle.Name
		cmd.Parameters("@code").Value = bundle.Code
		cmd.Parameters("@description").Value = bundle.Description

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value)
	End Function

	''' <summary>
	''' The BundleID argument is used, and Svc.BundleID is ignored.
	''' </summary>
	Public Function AddService(ByVal BundleID As Integer, ByVal Svc As ServiceInBundle) As Integer

		'@bundleID, @serviceID, @connDate, @disDate, @amount
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleserviceadd", True)
		cmd.Parameters("@bundleID").Value = BundleID
		cmd.Parameters("@serviceID").Value = Svc.ServiceID
		cmd.Parameters("@connDate").Value = Svc.ConnectionDate
		cmd.Parameters("@disDate").Value = Svc.DisconnectDate
		cmd.Parameters("@amount").Value = Svc.Amount

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value)
	End Function

	''' <summary>
	''' Returns the affected-row count from ExecuteNonQuery, not the first parameter as Add does.
	''' </summary>
	Public Function Save(ByVal bundle As Bundle) As Integer
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundlesave", True)
		cmd.Parameters("@id").Value = bundle.ID
		cmd.Parameters("@name").Value = bundle.Name
		cmd.Parameters("@code").Value = bundle.Code
		cmd.Parameters("@description").Value = bundle.Description

		Return cmd.ExecuteNonQuery()
	End Function

	Public Function SaveService(ByVal svc As ServiceInBundle) As Integer
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleservicesave", True)
		cmd.Parameters("@id").Value = svc.ID
		cmd.Parameters("@bundleID").Value = svc.BundleID
		cmd.Parameters("@serviceID").Value = svc.ServiceID
		cmd.Parameters("@connDate").Value = svc.ConnectionDate
		cmd.Parameters("@disDate").Value = svc.DisconnectDate
		cmd.Parameters("@amount").Value = svc.Amount

		Return cmd.ExecuteNonQuery()
	End Function

	Public Function IsCharge(ByVal BundleID As Integer) As Boolean
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleischarge", True)
		cmd.Parameters("@bundleID").Value = BundleID

		Return CInt(cmd.ExecuteScalar()) > 0
	End Function

	''' <summary>
	''' Returns False without calling the delete procedure when IsCharge reports a count above zero.
	''' </summary>
	Public Function Delete(ByVal BundleID As Integer) As Boolean
		If IsCharge(BundleID) Then
			Return False
		End If

		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundledelete", True)
		cmd.Parameters("@id").Value = BundleID
		cmd.ExecuteNonQuery()

		Return CInt(cmd.Parameters(0).Value) > 0
	End Function

	Public Function Delete(ByVal bundle As Bundle) As Boolean
		Return Delete(bundle.ID)
	End Function

	''' <summary>
	''' The count is looked up by cc.BundleID, whereas cc.ID identifies the charge record itself,
	''' which is what DeleteChargedBundle uses.
	''' </summary>
	Public Function GetCharged(ByVal AbonentID As Integer) As List(Of ChargedBundle)

		Dim charged = New List(Of ChargedBundle)()

		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundlescharged", True)
		cmd.Parameters("@abonentID").Value = AbonentID

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				charged.Add(New ChargedBundle(reader))
			Loop
		End Using

		For Each cc As ChargedBundle In charged
			cc.ServicesCount = GetServicesCount(cc.BundleID)
		Next

		Return charged

	End Function


	''' <summary>
	''' Only bundle.ID is sent; the rest of the Bundle object is not read.
	''' </summary>
	Public Function ChargeBundle(ByVal AbonentID As Integer, ByVal bundle As Bundle) As Integer

		'@AbonentID, @bundleID
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundlecharge", True)
		cmd.Parameters("@AbonentID").Value = AbonentID
		cmd.Parameters("@bundleID").Value = bundle.ID

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value)

	End Function

	''' <summary>
	''' The charge record is deleted first; if that fails, no abonent service is touched. Rows with
	''' no end date, or with an end date still in the future, are closed. Example: at 12:00, a row
	''' ending at 11:00 is kept as it is, while a row ending at 13:00, or one with no end, gets
	''' 11:50.
	''' </summary>
	Public Function DeactivateBundle(ByVal bundle As ChargedBundle) As Boolean

		' supression du bundle charge + modifier les date_to des services concernés...
		If Not DeleteChargedBundle(bundle) Then
			Return False
		End If

		Dim svcs = AbonentServices.Instance(Me.cn)
		Dim svcList As List(Of AbonentService) = svcs.Load(bundle.AbonentID, bundle.BundleID)
		For Each svc As AbonentService In svcList
			If svc.ToDate IsNot Nothing Then
				If svc.ToDate < DateTime.Now Then
					Continue For
				End If
			End If

			' Ten minutes before now, so the row already reads as ended when it is saved.
			svc.ToDate = DateTime.Now.AddMinutes(-10)
			svcs.Save(svc)
		Next

		Return True
	End Function


	''' <summary>
	''' Deletes by bundle.ID, the charge record, not by BundleID.
	''' </summary>
	Public Function DeleteChargedBundle(ByVal bundle As ChargedBundle) As Boolean

		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundlechargeddelete", True)
		cmd.Parameters("@id").Value = bundle.ID

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value) > 0

	End Function

	''' <summary>
	''' Copies svc's amount and dates onto the matching service row of every abonent charged with
	''' bdl. Abonent IDs of zero or less are skipped. The bundle's own service row is not saved
	''' here; SaveService does that.
	''' </summary>
	Public Sub UpdateService(ByVal bdl As Bundle, ByVal svc As ServiceInBundle)

		Dim abonents = New List(Of Integer)()

		' Get abon list
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleschargeabonentlist", True)
		cmd.Parameters("@bundleID").Value = bdl.ID

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				abonents.Add(DataReader.GetInt32Value(reader, "AbonentID"))
			Loop
		End Using

		Dim abonSvcs As AbonentServices = AbonentServices.Instance(Me.cn)

		For Each abonentId As Integer In abonents
			If abonentId <= 0 Then
				Continue For
			End If

			' Get services for each abon
			For Each abonSvc As AbonentService In abonSvcs.Load(abonentId, bdl.ID)
				If abonSvc.ServiceID <> svc.ServiceID Then
					Continue For
				End If

				' Update the service
				abonSvc.Amount = svc.Amount
				abonSvc.FromDate = svc.ConnectionDate
				abonSvc.ToDate = svc.DisconnectDate

				abonSvcs.Save(abonSvc)
			Next
		Next

	End Sub

	''' <summary>
	''' Creates one new service row per abonent charged with bdl. Add must come first to get the
	''' row's ID, which Save then needs to write the bundle, amount and dates.
	''' </summary>
	Public Sub ChargeService(ByVal bdl As Bundle, ByVal svc As ServiceInBundle)

		Dim abonents = New List(Of Integer)()

		' Get abon list
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleschargeabonentlist", True)
		cmd.Parameters("@bundleID").Value = bdl.ID

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				abonents.Add(DataReader.GetInt32Value(reader, "AbonentID"))
			Loop
		End Using

		Dim abonSvcs As AbonentServices = AbonentServices.Instance(Me.cn)

		For Each abonentId As Integer In abonents
			If abonentId <= 0 Then
				Continue For
			End If

			Dim abonSvc = New AbonentService() With { _
			.AbonentID = abonentId, _
			.BundleID = bdl.ID, _
			.Amount = svc.Amount, _
			.FromDate = svc.ConnectionDate, _
			.ToDate = svc.DisconnectDate _
			}

			abonSvc.ID = abonSvcs.Add(abonentId, svc.ServiceID)
			abonSvcs.Save(abonSvc)

		Next

	End Sub

	''' <summary>
	''' Ends the matching service row of every charged abonent, then changes the caller's svc
	''' object: its DisconnectDate is set to ten minutes ago and it is saved through SaveService.
	''' </summary>
	Public Sub DeactivateService(ByVal bdl As Bundle, ByVal svc As ServiceInBundle)
		Dim abonents = New List(Of Integer)()

		' Get abon list
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_bundleschargeabonentlist", True)
		cmd.Parameters("@bundleID").Value = bdl.ID

		Using reader As SqlDataReader = cmd.ExecuteReader()
			Do While reader.Read()
				abonents.Add(DataReader.GetInt32Value(reader, "AbonentID"))
			Loop
		End Using

		Dim abonSvcs As AbonentServices = AbonentServices.Instance(Me.cn)

		For Each abonentId As Integer In abonents
			If abonentId <= 0 Then
				Continue For
			End If

			' Get services for each abon
			For Each abonSvc As AbonentService In abonSvcs.Load(abonentId, bdl.ID)
				If abonSvc.ServiceID <> svc.ServiceID Then
					Continue For
				End If

				' Update the service
				abonSvc.ToDate = DateTime.Now.AddMinutes(-10)

				abonSvcs.Save(abonSvc)
			Next
		Next

		' Update the service in bundle (deactivate)
		svc.DisconnectDate = DateTime.Now.AddMinutes(-10)
		SaveService(svc)

	End Sub


End Class

''' <summary>
''' Bundle header row. The parameterless constructor gives empty strings and an empty Services list,
''' while the record constructor leaves Services as Nothing until Details fills it.
''' </summary>
<System.Serializable(), System.Reflection.Obfuscation(Exclude:=True)> _
Public Class Bundle
	Inherits EntityBase


	Private _Name As String

	Private _Code As String

	Private _Description As String

	Private _Services As List(Of ServiceInBundle)

	Private _ServicesCount As Integer


	Public Sub New()
		MyBase.New()

		Me.ID = 0
		Me.Name = String.Empty
		Me.Code = String.Empty
		Me.Description = String.Empty
		Me.Services = New List(Of ServiceInBundle)()
		Me.ServicesCount = 0

	End Sub

	''' <summary>
	''' ID is expected from the base Read, since this Read sets only Name, Code and Description.
	''' </summary>
	Public Sub New(ByVal rs As IDataRecord)
		Me.Read(rs)
	End Sub

	Public Property Name() As String
		Get
			Return Me._Name
		End Get
		Set(ByVal Value As String)
			Me._Name = Value
		End Set
	End Property

	Public Property Code() As String
		Get
			Return Me._Code
		End Get
		Set(ByVal Value As String)
			Me._Code = Value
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

	Public Property Services() As List(Of ServiceInBundle)
		Get
			Return Me._Services
		End Get
		Set(ByVal Value As List(Of ServiceInBundle))
			Me._Services = Value
		End Set
	End Property

	Public Property ServicesCount() As Integer
		Get
			Return Me._ServicesCount
		End Get
		Set(ByVal Value As Integer)
			Me._ServicesCount = Value
		End Set
	End Property

	Friend Overrides Sub Read(ByVal rs As IDataRecord)
		MyBase.Read(rs)

		Me.Name = DataReader.GetStringValue(rs, "Name")
		Me.Code = DataReader.GetStringValue(rs, "Code")
		Me.Description = DataReader.GetStringValue(rs, "Description")
	End Sub

	''' <summary>
	''' Returns Name, so a bundle converted to text shows its name.
	''' </summary>
	Public Overrides Function ToString() As String
		Return Me.Name
	End Function
End Class

''' <summary>
''' One service inside a bundle, with an amount and optional connection and disconnection dates; a
''' date without a value means no limit is stored.
''' </summary>
<System.Serializable(), System.Reflection.Obfuscation(Exclude:=True)> _
Public Class ServiceInBundle
	Inherits EntityBase


	Private _BundleID As Integer

	Private _ServiceID As Integer

	Private _Amount As Decimal

	Private _ConnectionDate As Date?

	Private _DisconnectDate As Date?

	Public Sub New()
		MyBase.New()

		Me.ID = 0
		Me.BundleID = 0
		Me.ServiceID = 0
		' A new entry defaults to an amount of 1, not 0.
		Me.Amount = 1
		Me.ConnectionDate = Nothing
		Me.DisconnectDate = Nothing

	End Sub

	Public Sub New(ByVal rs As IDataRecord)
		Me.Read(rs)
	End Sub

	Public Property BundleID() As Integer
		Get
			Return Me._BundleID
		End Get
		Set(ByVal Value As Integer)
			Me._BundleID = Value
		End Set
	End Property

	Public Property ServiceID() As Integer
		Get
			Return Me._ServiceID
		End Get
		Set(ByVal Value As Integer)
			Me._ServiceID = Value
		End Set
	End Property

	Public Property Amount() As Decimal
		Get
			Return Me._Amount
		End Get
		Set(ByVal Value As Decimal)
			Me._Amount = Value
		End Set
	End Property

	Public Property ConnectionDate() As Date?
		Get
			Return Me._ConnectionDate
		End Get
		Set(ByVal Value As Date?)
			Me._ConnectionDate = Value
		End Set
	End Property

	Public Property DisconnectDate() As Date?
		Get
			Return Me._DisconnectDate
		End Get
		Set(ByVal Value As Date?)
			Me._DisconnectDate = Value
		End Set
	End Property


	Friend Overrides Sub Read(ByVal rs As IDataRecord)
		MyBase.Read(rs)

		Me.BundleID = DataReader.GetInt32Value(rs, "BundleID")
		Me.ServiceID = DataReader.GetInt32Value(rs, "ServiceID")
		Me.Amount = DataReader.GetDecimalValue(rs, "Amount")
		Me.ConnectionDate = DataReader.GetNullableDate(rs, "ConnectionDate")
		Me.DisconnectDate = DataReader.GetNullableDate(rs, "DisconnectDate")

	End Sub


End Class

''' <summary>
''' One charge of a bundle to an abonent. ID is the charge record's own key and BundleID points to
''' the bundle. Name and Code come from the same row, and ServicesCount is filled only by
''' GetCharged, not by Read.
''' </summary>
<System.Serializable(), System.Reflection.Obfuscation(Exclude:=True)> _
Public Class ChargedBundle
	Inherits EntityBase


	Private _Name As String

	Private _Code As String

	Private _BundleID As Integer

	Private _AbonentID As Integer

	Private _ServicesCount As Integer

	Public Sub New()
		MyBase.New()
		Me.ID = 0
		Me.BundleID = 0
		Me.AbonentID = 0
		Me.ServicesCount = 0
		Me.Name = String.Empty
		Me.Code = String.Empty

	End Sub

	Public Sub New(ByVal rs As IDataRecord)
		Me.Read(rs)
	End Sub

	Public Property Name() As String
		Get
			Return Me._Name
		End Get
		Set(ByVal Value As String)
			Me._Name = Value
		End Set
	End Property

	Public Property Code() As String
		Get
			Return Me._Code
		End Get
		Set(ByVal Value As String)
			Me._Code = Value
		End Set
	End Property

	Public Property BundleID() As Integer
		Get
			Return Me._BundleID
		End Get
		Set(ByVal Value As Integer)
			Me._BundleID = Value
		End Set
	End Property

	Public Property AbonentID() As Integer
		Get
			Return Me._AbonentID
		End Get
		Set(ByVal Value As Integer)
			Me._AbonentID = Value
		End Set
	End Property

	Public Property ServicesCount() As Integer
		Get
			Return Me._ServicesCount
		End Get
		Set(ByVal Value As Integer)
			Me._ServicesCount = Value
		End Set
	End Property


	Friend Overrides Sub Read(ByVal rs As IDataRecord)

		MyBase.Read(rs)
		Me.BundleID = DataReader.GetInt32Value(rs, "BundleID")
		Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
		Me.Name = DataReader.GetStringValue(rs, "Name")
		Me.Code = DataReader.GetStringValue(rs, "Code")

	End Sub

End Class
