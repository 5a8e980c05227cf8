' Reads and writes PBX records through stored procedures on a SQL Server connection. PBXs issues
' the commands and PBX holds one row. Each method builds its command with MSSQL.NewCommand on the
' connection the instance holds. Reads pass each SqlDataReader row to the PBX constructor, and
' writes copy PBX properties or loose arguments into named procedure parameters. PBXs closes the
' connection on Dispose only when it created that connection from a connection string.
Imports System.Data.SqlTypes
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common.Enums
Imports System.Collections.Generic

''' <summary>
''' Data access class for PBXs
''' </summary>
Public Class PBXs
       Implements IDisposable

       ''' <summary>
       ''' Every command this class creates uses this connection, which comes from the caller or
       ''' from the string constructor.
       ''' </summary>
       Dim cn As SqlConnection
       ''' <summary>
       ''' True only when this instance created the connection, which makes Dispose close it. A
       ''' connection passed in by the caller is left to that caller.
       ''' </summary>
       Dim DisposeConnection As Boolean = False

       Public Sub New(cn As SqlConnection)
           Me.cn = cn
       End Sub

       Public Sub New(ConnectionString As String)
           cn = MSSQL.GetNewConnection(ConnectionString)
           DisposeConnection = True
       End Sub

	Public Function Load() As List(Of PBX)
		' The cast makes the call pick the nullable overload with no node, so rows are loaded
		' without a node filter.
		Return Load(CType(Nothing, Integer?))
	End Function

	Public Function Load(ParentNode As Node) As List(Of PBX)
		' Filters by the node's ID, so ParentNode must not be Nothing or the property access
		' throws.
		Return Load(ParentNode.ID)
	End Function

	Public Function Load(Optional ParentNodeID? As Integer = Nothing) As List(Of PBX)
		Dim Items As New List(Of PBX)

		' The False flag goes with adding parameters by hand below, while the commands created
		' with True look their parameters up by name without adding them.
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxdetails", False)
		' @nodeid is always sent, as DBNull when no node is given, and its value is replaced only
		' when ParentNodeID has one.
		cmd.Parameters.AddWithValue("@nodeid", DBNull.Value)
		If ParentNodeID.HasValue Then cmd.Parameters("@nodeid").Value = ParentNodeID.Value

		Using r As SqlDataReader = cmd.ExecuteReader()
			Do While r.Read
				Items.Add(New PBX(r))
			Loop
		End Using

		Return Items
	End Function

	Public Function Save(itm As PBX) As Integer
		' A positive ID means an existing record and every field is written. Zero or a negative ID
		' takes the insert path below.
		If itm.ID > 0 Then
			Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxsave", True)
			cmd.Parameters("@id").Value = itm.ID
			cmd.Parameters("@name").Value = itm.Name
			cmd.Parameters("@type").Value = itm.PBXType
			cmd.Parameters("@longdistancecode").Value = itm.LongDistanceCode
			cmd.Parameters("@internationalcode").Value = itm.InternationalCode
			cmd.Parameters("@regionalcode").Value = itm.RegionalCode
			cmd.Parameters("@internaltarifid").Value = itm.InternalTarifID
			cmd.Parameters("@contact").Value = itm.Contact
			cmd.Parameters("@address").Value = itm.Address
			cmd.Parameters("@telephone").Value = itm.Telephone
			cmd.Parameters("@email").Value = itm.Email
			cmd.Parameters("@countrycode").Value = itm.CountryCode
			cmd.Parameters("@completetoe164").Value = itm.CompleteToE164
			cmd.Parameters("@autocreateabonents").Value = itm.AutoCreateAbonents
			' This is a nullable comparison. A Nothing or 0 AutoPlaneID sends DBNull, while a
			' value such as 1 (Plane.Empty) is sent as it is.
			cmd.Parameters("@autoplaneid").Value = If(itm.AutoPlaneID > 0, itm.AutoPlaneID, DBNull.Value)

			cmd.ExecuteNonQuery()
		Else
			' The insert path sends only the name, the fixed type "Auto" and the node, so the
			' other properties are not stored here.
			Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxadd", True)
			cmd.Parameters("@name").Value = itm.Name
			cmd.Parameters("@type").Value = "Auto"
			cmd.Parameters("@nodeid").Value = itm.NodeID
			cmd.ExecuteNonQuery()
			' The new ID is read from the command's first parameter after execution and written
			' back into itm, so the next Save of the same object takes the update path.
			itm.ID = CInt(cmd.Parameters(0).Value)
		End If

		Return itm.ID
	End Function

	''' <summary>
	''' Saving PBX
	''' </summary>
	''' <param name="id">PBX ID</param>
	''' <param name="Name">PBX name</param>
	Public Function Save(id As Integer, Name As String) As Integer
		' Only @id and @name are set, and the procedure's other parameters stay as NewCommand
		' supplied them.
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxsave", True)
		cmd.Parameters("@id").Value = id
		cmd.Parameters("@name").Value = Name
		cmd.ExecuteNonQuery()

		' Returns the command's first parameter after execution, converted to Integer by the
		' return type.
		Return cmd.Parameters(0).Value
	End Function

	''' <summary>
	''' Saving PBX
	''' </summary>
	''' <param name="id">PBX ID</param>
	Public Function Save(id As Integer, Name As String, PBXType As String,
						 LongDistanceCode As String,
						 InternationalCode As String,
						 RegionalCode As String,
						 InternalTarifID As Long,
						 Contact As String,
						 Address As String,
						 Telephone As String,
						 EMail As String,
						 CountryCode As String, AppendClid As String, CompleteToE164 As Boolean, AutoCreateAbonents As Boolean, AutoPlaneID As Long) As Integer
		' Unlike Save(itm), this overload also sets @appendclid and passes AutoPlaneID unchanged,
		' so a 0 is sent as 0 rather than DBNull.
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxsave", True)
		cmd.Parameters("@id").Value = id
		cmd.Parameters("@name").Value = Name
		cmd.Parameters("@type").Value = PBXType
		cmd.Parameters("@longdistancecode").Value = LongDistanceCode
		cmd.Parameters("@internationalcode").Value = InternationalCode
		cmd.Parameters("@regionalcode").Value = RegionalCode

		cmd.Parameters("@internaltarifid").Value = InternalTarifID

		cmd.Parameters("@contact").Value = Contact
		cmd.Parameters("@address").Value = Address
		cmd.Parameters("@telephone").Value = Telephone
		cmd.Parameters("@email").Value = EMail
		cmd.Parameters("@countrycode").Value = CountryCode
		cmd.Parameters("@appendclid").Value = AppendClid
		cmd.Parameters("@completetoe164").Value = CompleteToE164

		cmd.Parameters("@autocreateabonents").Value = AutoCreateAbonents
		cmd.Parameters("@autoplaneid").Value = AutoPlaneID

		cmd.ExecuteNonQuery()

		Return cmd.Parameters(0).Value
	End Function

       Public Sub SetConfiguration(PBXID As Integer, ConfigurationText As String)
           Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxsaveconfiguration", True)
           cmd.Parameters("@id").Value = PBXID
           cmd.Parameters("@configuration").Value = ConfigurationText
           cmd.ExecuteNonQuery()
       End Sub


       ''' <summary>
       ''' Returns the Configuration column of the first row, or String.Empty when the procedure
       ''' returns no row.
       ''' </summary>
       Public Function GetConfiguration(PBXID As Integer) As String
           Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxgetconfiguration", True)
           cmd.Parameters("@id").Value = PBXID
           Using rs As SqlDataReader = cmd.ExecuteReader
               If rs.Read Then
                   Return DataReader.GetStringValue(rs, "Configuration")
               End If

           End Using

           Return String.Empty
       End Function

	Public Function Delete(id As Integer) As Boolean
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxdelete", True)
		cmd.Parameters("@id").Value = id
		cmd.ExecuteNonQuery()

		' True when the command's first parameter holds a positive number after execution.
		Return CInt(cmd.Parameters(0).Value) > 0
	End Function

	Public Function Details(PBXID As Integer) As PBX
		' Uses the same procedure as Load but filters by @id instead of @nodeid. Returns Nothing
		' when no row comes back.
		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxdetails", False)
		cmd.Parameters.AddWithValue("@id", DBNull.Value)
		cmd.Parameters("@id").Value = PBXID

		Using r As SqlDataReader = cmd.ExecuteReader()
			If r.Read Then
				Return New PBX(r)
			End If
		End Using

		Return Nothing

	End Function

       Public Sub UpdatePBXType(EquipmentId As Integer, ParserName As String)
           Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_pbxsave", True)
           cmd.Parameters("@id").Value = EquipmentId
           cmd.Parameters("@type").Value = ParserName
           cmd.ExecuteNonQuery()
       End Sub

       Public Shared Function Instance(cn As SqlConnection) As PBXs
           Return New PBXs(cn)
       End Function

       Private disposedValue As Boolean
       ''' <summary>
       ''' disposedValue makes every call after the first do nothing. The connection is closed and
       ''' released only through Dispose() and only when DisposeConnection is True.
       ''' </summary>
       Protected Overridable Sub Dispose(disposing As Boolean)
           If Not disposedValue Then
               If disposing AndAlso cn IsNot Nothing AndAlso DisposeConnection Then
                   cn.Close()
                   cn.Dispose()
                   cn = Nothing
               End If
           End If
           disposedValue = True
       End Sub

       Public Sub Dispose() Implements IDisposable.Dispose
           Dispose(True)
           GC.SuppressFinalize(Me)
       End Sub
   End Class

''' <summary>
''' Holds one PBX row. ID comes from EntityBase, since it is used here without being declared.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class PBX
	Inherits EntityBase

	Public Property NodeID As Integer
	Public Property Name As String
	Public Property PBXType As String

	Public Property Address As String
	Public Property Contact As String
	Public Property Telephone As String
	Public Property Email As String

	'Numbering Plan
	Public Property RegionalCode As String
	Public Property CountryCode As String

	''' <summary>
	''' Local long distance access code (0 or 9 or etc.)
	''' </summary>
	Public Property LongDistanceCode As String

	''' <summary>
	''' International code (0011, 00, +, etc)
	''' </summary>
	Public Property InternationalCode As String
	Public Property CompleteToE164 As Boolean

	Public Property AutoCreateAbonents As Boolean

	Public Property AutoPlaneID As Integer?

	Public Property InternalTarifID As Integer

	Public Sub New()
		' A new PBX starts pointed at Plane.Empty (1), the plane that Planes.Load leaves out.
		AutoPlaneID = Plane.Empty
	End Sub
	Public Sub New(rs As SqlDataReader)
		' The inherited Read runs on the same row before the columns below are read.
		Read(rs)
		' A failure while reading any column ends the block silently, so that property and all the
		' ones after it keep their defaults.
		Try
			Name = DataReader.GetStringValue(rs, "Name")
			NodeID = DataReader.GetInt32Value(rs, "NodeID")
			PBXType = DataReader.GetStringValue(rs, "Type")

			Address = DataReader.GetStringValue(rs, "Address")
			Contact = DataReader.GetStringValue(rs, "Contact")
			Telephone = DataReader.GetStringValue(rs, "Telephone")
			Email = DataReader.GetStringValue(rs, "Email")

			RegionalCode = DataReader.GetStringValue(rs, "RegionalCode")
			CountryCode = DataReader.GetStringValue(rs, "CountryCode")
			LongDistanceCode = DataReader.GetStringValue(rs, "LongDistanceCode")
			InternationalCode = DataReader.GetStringValue(rs, "InternationalCode")
			CompleteToE164 = DataReader.GetBooleanValue(rs, "CompleteToE164")

			AutoCreateAbonents = DataReader.GetBooleanValue(rs, "AutoCreateAbonents")
			' A NULL column becomes 0 rather than Nothing, so a loaded PBX never has a Nothing
			' AutoPlaneID, and Save(itm) then sends that 0 as DBNull.
			AutoPlaneID = DataReader.GetNullableInt32(rs, "AutoPlaneID").GetValueOrDefault()
			InternalTarifID = DataReader.GetInt32Value(rs, "InternalTarifID")
		Catch
		End Try
	End Sub
	Public Overrides Function ToString() As String
		Return Name
	End Function
End Class
