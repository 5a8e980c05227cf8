' Reads and writes backup history through stored procedures on a connection supplied by the
' caller. Load is shared and builds one Backup per row of the list procedure. Add, Save and
' ClearBackupsHistory use the connection stored when the Backups instance is made with New or
' Instance. Backup is a plain row object whose constructor copies six columns from the reader's
' current row.
Imports System.Collections.Generic
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

Public Class Backups

#Region "Private fields"
	Private cn As SqlConnection
	Private cmdAdd As SqlCommand = Nothing
#End Region

#Region "Constructor"
	Public Sub New(ByVal cn As SqlConnection)
		Me.cn = cn
	End Sub
#End Region

	''' <summary>
	''' Returns an empty list when the procedure yields no rows; the Using block closes the reader
	''' before the list is returned.
	''' </summary>
	Public Shared Function Load(ByVal cn As SqlConnection) As List(Of Backup)

		Dim backupList = New List(Of Backup)()

		Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_backuplist", True)
		Using rs As SqlDataReader = cmd.ExecuteReader()

			Do While rs.Read()
				backupList.Add(New Backup(rs))
			Loop
		End Using
		Return backupList

	End Function

	''' <summary>
	''' Omitted arguments are sent as their defaults: RecDate becomes DateTime.MinValue, because
	''' Nothing for a value type is its default, and the integers become 0. After execution, the
	''' command's first parameter is read and a value above zero means True.
	''' </summary>
	Public Function Add(Optional [RecDate] As DateTime = Nothing, Optional RecType As Integer = 0, Optional Description As String = Nothing, Optional Filename As String = Nothing, Optional Result As Integer = 0) As Boolean
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_backupadd", True)

		cmd.Parameters("@recdate").Value = [RecDate]
		cmd.Parameters("@type").Value = RecType
		cmd.Parameters("@description").Value = Description
		cmd.Parameters("@filename").Value = Filename
		cmd.Parameters("@result").Value = Result

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value) > 0
	End Function

	''' <summary>
	''' Unlike Add, any nonzero value in the first parameter counts as success, so a negative value
	''' also returns True.
	''' </summary>
	Public Function Save(ID As Integer, Optional Description As String = Nothing) As Boolean
		Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_backupsave", True)

		cmd.Parameters("@id").Value = ID
		cmd.Parameters("@description").Value = Description

		cmd.ExecuteNonQuery()
		Return CInt(cmd.Parameters(0).Value) <> 0
	End Function

	''' <summary>
	''' Runs a plain DELETE with no WHERE clause, so every row of BackupHistory is removed.
	''' </summary>
	Public Sub ClearBackupsHistory()
		Using cmd = New SqlCommand("DELETE FROM BackupHistory", Me.cn)
			cmd.ExecuteNonQuery()
		End Using
	End Sub

	Public Shared Function Instance(ByVal cn As SqlConnection) As Backups
		Return New Backups(cn)
	End Function

End Class

<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class Backup


	Private _ID As Integer

	Private _RecDate As Date

	Private _Type As Integer

	Private _Description As String

	Private _Filename As String

	Private _Result As Integer

	Public Property ID() As Integer
		Get
			Return Me._ID
		End Get
		Set(ByVal Value As Integer)
			Me._ID = Value
		End Set
	End Property

	Public Property RecDate() As Date
		Get
			Return Me._RecDate
		End Get
		Set(ByVal Value As Date)
			Me._RecDate = Value
		End Set
	End Property

	Public Property Type() As Integer
		Get
			Return Me._Type
		End Get
		Set(ByVal Value As Integer)
			Me._Type = Value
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

	Public Property Filename() As String
		Get
			Return Me._Filename
		End Get
		Set(ByVal Value As String)
			Me._Filename = Value
		End Set
	End Property

	Public Property Result() As Integer
		Get
			Return Me._Result
		End Get
		Set(ByVal Value As Integer)
			Me._Result = Value
		End Set
	End Property

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' ID is read here directly because Backup does not inherit EntityBase; the reader must be
	''' positioned on a row that has all six columns.
	''' </summary>
	Public Sub New(ByVal rs As SqlDataReader)

		Me.ID = DataReader.GetInt32Value(rs, "ID")
		Me.RecDate = DataReader.GetDate(rs, "RecDate")
		Me.Type = DataReader.GetInt32Value(rs, "Type")
		Me.Description = DataReader.GetStringValue(rs, "Description")
		Me.Filename = DataReader.GetStringValue(rs, "Filename")
		Me.Result = DataReader.GetInt32Value(rs, "Result")

	End Sub

End Class
