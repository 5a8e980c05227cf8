' Central SQL Server helpers: a shared connection string feeds GetNewConnection, which returns an
' already opened connection that the caller must dispose. NewCommand and NewQuery build commands
' on such a connection, and GetList or GetEnumerable turn reader rows into entities through each
' entity's Read. SetLanguege copies the culture code from the machine registry into the Settings
' table.
Imports QuataRo.Tariscope.DAL
Imports Microsoft.Data.SqlClient
Imports Microsoft.Win32
Namespace Global.QuataRo.Tariscope
Public Class MSSQL
    Private Shared _ConnectionString As String
    Const CultureCodeKey As String = "CultureCode"
    Public Shared Function NewCommand(cn As SqlConnection, ProcName As String, Optional ReadParams As Boolean = True) As SqlCommand
        Dim c = New SqlCommand(ProcName, cn) With {
            .CommandType = CommandType.StoredProcedure
        }
        If ReadParams Then
            ' DeriveParameters asks the server for the procedure's parameter list, so the
            ' connection must already be open and each call costs a round trip. On SQL Server the
            ' return value parameter comes first, which is why callers read Parameters(0) after
            ' executing.
            SqlCommandBuilder.DeriveParameters(c)
        End If
        Return c
    End Function
    Public Shared Function NewQuery(cn As SqlConnection, Text As String, Optional CommandTimeout As Integer = 30) As SqlCommand
        Return New SqlCommand(Text, cn) With {
            .CommandTimeout = CommandTimeout
        }
    End Function
    ''' <summary>
    ''' Reads the whole result set eagerly, building one new T per row through its Read override.
    ''' </summary>
    Public Shared Function GetList(Of T As {New, EntityBase})(rs As SqlDataReader) As List(Of T)
        Dim L = New List(Of T)
        Do While rs.Read()
            Dim item = New T()
            item.Read(rs)
            L.Add(item)
        Loop
        Return L
    End Function
    ''' <summary>
    ''' Rows are read only as the caller enumerates, so the reader and its connection must stay open
    ''' until enumeration finishes.
    ''' </summary>
    Public Shared Iterator Function GetEnumerable(Of T As {New, EntityBase})(rs As SqlDataReader) As IEnumerable(Of T)
        Do While rs.Read()
            Dim item = New T()
            item.Read(rs)
            Yield item
        Loop
    End Function

    Public Shared Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set
            _ConnectionString = Value
        End Set
    End Property

    Public Shared Function GetNewConnection() As SqlConnection
        Return GetNewConnection(MSSQL.ConnectionString)
    End Function
    Public Shared Function GetNewConnection(CnString As String) As SqlConnection
        Dim cn As New SqlConnection(CnString)
        cn.Open()
        Return cn
    End Function
    Public Shared Sub SetLanguege(cn As SqlConnection)
        ' Reads the default value of the Culture key and falls back to "en" when that value is
        ' absent. If the subkey itself is missing, OpenSubKey returns Nothing and GetValue throws.
        Dim clc = Registry.LocalMachine.OpenSubKey("SOFTWARE\QuataRo\Tariscope\Culture", False).GetValue(String.Empty, "en").ToString()
        Dim cmd = cn.CreateCommand()
        cmd.CommandText = $"Select top 1 Value from Settings where [Key] = '{MSSQL.CultureCodeKey}'"
        Dim res = cmd.ExecuteScalar()
        ' Writes only when the row is missing or differs. For example, registry "de" against
        ' stored "en" updates the existing row to "de", while no stored row inserts a new one.
        If res Is Nothing OrElse Not clc.Equals(res.ToString()) Then
            Dim q = String.Empty
            If (res IsNot Nothing) Then
                q = $"Update Settings Set Value = @Value ,[Description]='' Where [Key] = '{MSSQL.CultureCodeKey}'"
            Else
                q = $"Insert Into Settings ([Key], Value, [Description]) Values('{MSSQL.CultureCodeKey}',@Value,'')"
            End If
            cmd.CommandText = q
            cmd.Parameters.AddWithValue("@Value", clc)
            cmd.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Opens its own connection and disposes it when the sync is done.
    ''' </summary>
    Public Shared Sub SetLanguege()
        Using cn As SqlConnection = GetNewConnection()
            MSSQL.SetLanguege(cn)
        End Using
    End Sub

End Class
End Namespace
