' Shared SQL Server helpers that build stored-procedure commands and list databases on a
' connection, servers visible on the network, or instances on this machine. EnumerateServers uses
' SqlDataSourceEnumerator for the network, or SMO for a local-only lookup. When SMO throws, it
' falls back to the registry's InstalledInstances list. Failures return Nothing instead of
' raising, and the network path also shows the error in a message box.
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.Win32
Imports System.Data

Friend Class SQLConnectionHelper

#Region "Query"

	Public Shared Function NewCommand(ByVal cn As SqlConnection, ByVal ProcName As String, Optional ByVal ReadParams As Boolean = True) As SqlCommand
		Dim cm As New SqlCommand(ProcName, cn)
		cm.CommandType = CommandType.StoredProcedure
		If ReadParams Then
			' DeriveParameters asks the server for the procedure's parameters, so cn must already
			' be open; pass ReadParams as False to skip that round trip.
			SqlCommandBuilder.DeriveParameters(cm)
		End If
		Return cm
	End Function

#End Region

#Region "Enums"

	Public Shared Function EnumerateDatabases(ByVal cn As SqlConnection) As List(Of String)
		Dim dt As DataTable = cn.GetSchema("Databases")
		Dim list As List(Of String) = New List(Of String)
		For Each dr As DataRow In dt.Rows
			list.Add(dr("database_name"))
		Next
		Return list
	End Function

	Public Shared Function EnumerateServers(Optional ByVal LocalOnly As Boolean = False) As List(Of String)
		Dim servers As List(Of String) = New List(Of String)
		If Not LocalOnly Then
			Try
				Dim dt As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources
				For Each dr As DataRow In dt.Rows
					Dim servername As String = dr("ServerName")
					' Named instances are listed as Server\Instance, while a default instance
					' gives the server name alone.
					If dr("InstanceName").ToString.Length > 0 Then
						servername &= "\" & dr("InstanceName").ToString
					End If
					servers.Add(servername)
				Next
				Return servers
			Catch ex As Exception
				MsgBox(ex.Message)
				Return Nothing
			End Try
		Else
			Try
				Dim dt As DataTable = SmoApplication.EnumAvailableSqlServers(True)
				If dt.Rows.Count > 0 Then
					For Each dr As DataRow In dt.Rows
						servers.Add(dr("Name"))
					Next
				End If
				Return servers
			Catch ex1 As Exception
				Try
					Return EnumerateLocalServers()
				Catch ex2 As Exception
					Return Nothing
				End Try
			End Try
		End If
	End Function

	Public Shared Function EnumerateLocalServers() As List(Of String)
		Dim instances() As String
		Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server")
			instances = CType(key.GetValue("InstalledInstances"), String())
		End Using
		Dim servers As List(Of String) = New List(Of String)
		If instances.Length > 0 Then
			For Each i As String In instances
				' MSSQLSERVER is the default instance, which is addressed by the machine name
				' alone.
				If i = "MSSQLSERVER" Then
					servers.Add(System.Environment.MachineName)
				Else
					servers.Add(System.Environment.MachineName & "\" & i)
				End If
			Next
		End If
		Return servers
	End Function

#End Region

End Class
