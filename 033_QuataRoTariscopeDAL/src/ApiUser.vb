' Stores API accounts and their claims in SQL Server through one connection given at construction.
' ApiUsers runs each query on that connection and turns result rows into ApiUser objects, whose
' Read copies the username, password hash and description after the base entity columns. Claims
' live in a separate ApiUsersClaims table keyed by ApiUserID: GetClaims and HasClaim read it, and
' UpdateClaims replaces a user's full set. Integer IDs are formatted into the SQL text, while text
' values go in as parameters with Nothing turned into an empty string.
Imports QuataRo.Shared.Components.DAL

Public Class ApiUsers
    Private ReadOnly cn As Microsoft.Data.SqlClient.SqlConnection
    Public Sub New(ByVal cn As Microsoft.Data.SqlClient.SqlConnection)
        Me.cn = cn
    End Sub

    Public Shared Function Instance(ByVal cn As Microsoft.Data.SqlClient.SqlConnection) As ApiUsers
        Return New ApiUsers(cn)
    End Function

    ''' <summary>
    ''' Returns the row whose ID matches, or Nothing when the query yields no row. The loop returns
    ''' on its first pass, so at most one row is read.
    ''' </summary>
    Public Function Details(ByVal ID As Integer) As ApiUser
        Const sql = "select top 1 * from ApiUsers where ID={0}"
        Using rs = MSSQL.NewQuery(cn, String.Format(sql, ID), 30).ExecuteReader
            While rs.Read
                Return New ApiUser(rs)
            End While
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up by username passed as a parameter. A Nothing username is sent as an empty string
    ''' rather than left unset.
    ''' </summary>
    Public Function Details(ByVal Username As String) As ApiUser
        Const sql = "select top 1 * from ApiUsers where Username=@Username"
        Dim cmd = MSSQL.NewQuery(cn, sql, 30)
        cmd.Parameters.AddWithValue("@Username", If(Username, String.Empty))
        Using rs = cmd.ExecuteReader
            While rs.Read
                Return New ApiUser(rs)
            End While
        End Using
        Return Nothing
    End Function

    Public Function GetClaims(ByVal UserID As Integer) As List(Of String)
        Dim ret As New List(Of String)
        Const sql = "select Api from ApiUsersClaims where ApiUserID={0}"
        Using rs = MSSQL.NewQuery(cn, String.Format(sql, UserID), 30).ExecuteReader
            While rs.Read
                ret.Add(rs.GetString(0))
            End While
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' True when at least one claims row for this user has exactly this Api value. A Nothing claim
    ''' is compared as an empty string.
    ''' </summary>
    Public Function HasClaim(ByVal UserID As Integer, ByVal Claim As String) As Boolean
        Const sql = "select count(ID) from ApiUsersClaims where ApiUserID={0} and Api=@Api"
        Dim cmd = MSSQL.NewQuery(cn, String.Format(sql, UserID), 30)
        cmd.Parameters.AddWithValue("@Api", If(Claim, String.Empty))
        Return CInt(cmd.ExecuteScalar) > 0
    End Function

    Public Function Load() As List(Of ApiUser)
        Const sql = "select * from ApiUsers"
        Dim ret As New List(Of ApiUser)
        Using rs = MSSQL.NewQuery(cn, sql, 30).ExecuteReader
            While rs.Read
                ret.Add(New ApiUser(rs))
            End While
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Parameters are taken in the order username, description, hash, which differs from the column
    ''' order in the INSERT. The parameter names, not their positions, tie the values to the
    ''' columns.
    ''' </summary>
    Public Sub Add(ByVal Username As String,
                   ByVal Description As String,
                   ByVal PasswordHash As String)
        Const sql = "INSERT INTO [dbo].[ApiUsers] ([Username] ,[PasswordHash] ,[Description]) VALUES (@Username , @PasswordHash , @Description)"
        Dim cmd = MSSQL.NewQuery(cn, sql, 30)
        cmd.Parameters.AddWithValue("@Username", If(Username, String.Empty))
        cmd.Parameters.AddWithValue("@PasswordHash", If(PasswordHash, String.Empty))
        cmd.Parameters.AddWithValue("@Description", If(Description, String.Empty))
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub Delete(ByVal UserID As Integer)
        Const sql = "delete from ApiUsers where ID={0}"
        MSSQL.NewQuery(cn, String.Format(sql, UserID), 30).ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Changes only the username and description; the password hash is changed solely through
    ''' UpdatePassword.
    ''' </summary>
    Public Sub Update(ByVal UserID As Integer,
                      ByVal Username As String,
                      ByVal Description As String)
        Const sql = "UPDATE [dbo].[ApiUsers] SET [Username] = @Username, [Description] = @Description WHERE ID={0}"
        Dim cmd = MSSQL.NewQuery(cn, String.Format(sql, UserID), 30)
        cmd.Parameters.AddWithValue("@Username", If(Username, String.Empty))
        cmd.Parameters.AddWithValue("@Description", If(Description, String.Empty))
        cmd.ExecuteNonQuery()
    End Sub
    Public Sub UpdatePassword(ByVal UserID As Integer,
                              ByVal PasswordHash As String)
        Const sql = "UPDATE [dbo].[ApiUsers] SET PasswordHash = @PasswordHash WHERE ID={0}"
        Dim cmd = MSSQL.NewQuery(cn, String.Format(sql, UserID), 30)
        cmd.Parameters.AddWithValue("@PasswordHash", If(PasswordHash, String.Empty))
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub UpdateClaims(ByVal UserID As Integer,
                            ByVal Claims As List(Of String))
        Const deleteAll = "delete from ApiUsersClaims where ApiUserID={0}"
        MSSQL.NewQuery(cn, String.Format(deleteAll, UserID), 30).ExecuteNonQuery()

        If Claims IsNot Nothing AndAlso Claims.Count > 0 Then
            Dim lst As New List(Of String)
            Dim values As New List(Of String)
            For Each Claim In Claims
                ' values.Count is read before the value is added, so the placeholder number equals
                ' the value's index and matches the parameter name added below.
                lst.Add(String.Format("({0} , @Api{1})", UserID, values.Count))
                values.Add(If(Claim, String.Empty))
            Next

            Const sql = "INSERT INTO [dbo].[ApiUsersClaims] ([ApiUserID] ,[Api]) VALUES {0}"
            Dim cmd = MSSQL.NewQuery(cn, String.Format(sql, String.Join(",", lst)), 30)
            For i = 0 To values.Count - 1
                cmd.Parameters.AddWithValue("@Api" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End If
    End Sub
End Class

<System.Serializable()> <System.Reflection.Obfuscation(Exclude:=True)> _
Public Class ApiUser
    Inherits EntityBase

    Public Property Username As String
    Public Property PasswordHash As String
    Public Property Description As String

    ''' <summary>
    ''' ID starts at 0 for an object that was not read from the database.
    ''' </summary>
    Public Sub New()
        ID = 0
    End Sub

    Public Sub New(ByVal rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)

        Username = DataReader.GetStringValue(rs, "Username")
        PasswordHash = DataReader.GetStringValue(rs, "PasswordHash")
        Description = DataReader.GetStringValue(rs, "Description")
    End Sub
End Class
