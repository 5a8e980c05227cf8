' Manages the services attached to a plane through stored procedures. PlaneServices issues the
' commands on a connection supplied by the caller, and PlaneService holds one row together with
' the service name. Add links a service to a plane, Save updates the dates, description and amount
' of an existing link, and Delete removes it. PlaneService has no base class here and reads its
' own ID from the row.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL.DataReader

Public Class PlaneServices
	Dim cn As SqlConnection
	Sub New(cn As SqlConnection)
		Me.cn = cn
	End Sub

	''' <summary>
	''' Loading services that belong to a plane
	''' </summary>
	Public Function Load(PlaneID As Integer) As List(Of PlaneService)
		Dim Items As New List(Of PlaneService)

		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeservicedetails", True)
		' Same procedure as Details, filtered by plane instead of by row ID.
		cmd.Parameters("@planeid").Value = PlaneID
		Using r As SqlDataReader = cmd.ExecuteReader()

			Do While r.Read
				Items.Add(New PlaneService(r))
			Loop

		End Using

		Return Items
	End Function

	Public Function Details(ID As Integer) As PlaneService

		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeservicedetails", True)
		cmd.Parameters("@id").Value = ID

		Using r As SqlDataReader = cmd.ExecuteReader()

			If r.Read Then
				Return New PlaneService(r)
			End If

		End Using

		' Returns Nothing when no row matches the ID.
		Return Nothing
	End Function

	''' <summary>
	''' Saving plane service
	''' </summary>
	''' <param name="itm">Plane service object</param>
	Public Function Save(itm As PlaneService) As Boolean
		' Only a row with an ID above 0 can be saved, and anything else throws.
		If itm.ID > 0 Then
			Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeservicesave", True)
			With cmd.Parameters
				.Item("@id").Value = itm.ID
				' A Nothing FromDate falls back to Abonents.MinConnectDate and a Nothing ToDate to
				' Abonents.MaxDisconnectDate. Date then drops the time, so 14:30 on a given day is
				' sent as midnight of that day.
				.Item("@fromdate").Value = (If(itm.FromDate, CDate(DAL.Abonents.MinConnectDate))).Date
				.Item("@todate").Value = (If(itm.ToDate, CDate(DAL.Abonents.MaxDisconnectDate))).Date
				.Item("@description").Value = itm.Description
				.Item("@amount").Value = itm.Amount
			End With
			cmd.ExecuteNonQuery()
			' Success means the command's first parameter is positive after execution.
			Return CInt(cmd.Parameters(0).Value) > 0
		Else
			Throw New Exception("Cannot update nonexisting item")
		End If
	End Function
	Public Function Delete(ID As Integer) As Boolean
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeservicedelete", True)
		cmd.Parameters("@id").Value = ID
		cmd.ExecuteNonQuery()

		Return CInt(cmd.Parameters(0).Value) > 0
	End Function
	Public Function Delete(itm As PlaneService) As Boolean
		Return Delete(itm.ID)
	End Function

	Public Function Add(PlaneId As Integer, ServiceId As Integer) As Integer
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeserviceadd", True)
		cmd.Parameters("@planeid").Value = PlaneId
		cmd.Parameters("@serviceid").Value = ServiceId
		cmd.ExecuteNonQuery()

		' Returns the command's first parameter after execution, converted to Integer by the
		' return type.
		Return cmd.Parameters(0).Value
	End Function
End Class

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class PlaneService
       Public Property ID As Integer
       Public Property PlaneID As Integer
       Public Property FromDate As Date?
       Public Property ToDate As Date?
       Public Property Description As String
       Public Property Amount As Decimal
       Public Property ServiceID As Integer
       Public Property ServiceName As String

       Public Sub New()
       End Sub

       Public Sub New(rs As SqlDataReader)
           ID = GetInt32Value(rs, "ID")

           ' NULL dates stay Nothing here, and Save turns them into the fallback dates only when
           ' writing.
           FromDate = GetNullableDate(rs, "FromDate")
           ToDate = GetNullableDate(rs, "ToDate")
           Description = GetStringValue(rs, "Description")
           Amount = GetDecimalValue(rs, "Amount")

           PlaneID = GetInt32Value(rs, "PlaneID")
           ServiceID = GetInt32Value(rs, "ServiceID")
           ServiceName = GetStringValue(rs, "ServiceName")
       End Sub

   End Class
