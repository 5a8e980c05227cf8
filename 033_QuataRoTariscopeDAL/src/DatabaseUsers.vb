' Lists, looks up, creates and removes database users together with their server logins, and sets
' login passwords, over the connection given to the constructor. List and Details turn sp_helpuser
' rows into DatabaseUser objects, and SidText renders the binary SID as hex text. Add creates the
' login and grants it access to the current database in one batch, and Delete undoes both in one
' batch.
Imports Microsoft.Data.SqlClient
Public Class DatabaseUsers
    Private cn As SqlConnection
    Public Function List() As List(Of DatabaseUser)
        Dim l As New List(Of DatabaseUser)
        ' sp_helpuser can return several rows for one user, one per role, so login names already
        ' seen are tracked and only the first row for each is kept. Rows with a NULL LoginName all
        ' share the empty key, so only the first of them survives.
        Dim already As New List(Of String)
        Dim q = MSSQL.NewCommand(cn, "sp_helpuser", False)
        Using rs = q.ExecuteReader
            While rs.Read
                If Not already.Contains(rs("LoginName").ToString) Then
                    l.Add(New DatabaseUser With {.Login = rs("LoginName").ToString, .Username = rs("UserName").ToString, .UserID = CInt(rs("UserID")), .SID = SidText(rs("SID"))})
                    already.Add(rs("LoginName").ToString)
                End If
            End While
        End Using
        Return l
    End Function
    Public Function Details(UserName As String) As DatabaseUser
        Dim q = MSSQL.NewCommand(cn, "sp_helpuser", False)
        q.Parameters.AddWithValue("@name_in_db", UserName)
        Using rs = q.ExecuteReader
            ' Only the first row is used, and with no row the method returns Nothing.
            While rs.Read
                Return New DatabaseUser With {.Login = rs("LoginName").ToString, .Username = rs("UserName").ToString, .UserID = CInt(rs("UserID")), .SID = SidText(rs("SID"))}
            End While
        End Using
        Return Nothing
    End Function
    ''' <summary>
    ''' Formats a varbinary SID as 0x followed by uppercase hex, so the bytes 1 and 5 become 0x0105.
    ''' Any value that is not a byte array, DBNull included, goes through ToString.
    ''' </summary>
    Private Shared Function SidText(value As Object) As String
        Dim b = TryCast(value, Byte())
        If b Is Nothing Then Return value.ToString
        Return "0x" & BitConverter.ToString(b).Replace("-", "")
    End Function
    Public Function SavePassword(user As DatabaseUser) As Boolean
        Try
            Dim q As New SqlCommand(String.Empty, cn)
            ' Only the new password is passed to sp_password. True means the command ran without
            ' an exception, and any error gives False.
            q.CommandText = "exec master.dbo.sp_password @new=@new, @loginame=@loginame"
            q.Parameters.AddWithValue("@new", If(user.Password, String.Empty))
            q.Parameters.AddWithValue("@loginame", If(user.Login, String.Empty))
            q.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Sub Add(user As DatabaseUser)
        Dim q As New SqlCommand(String.Empty, cn)
        Dim cmd1 As String = <a>
                                EXEC master.dbo.sp_grantlogin @loginame = @login
                                EXEC master.dbo.sp_defaultdb @loginame = @login, @defdb = N'master'
                                EXEC dbo.sp_grantdbaccess @loginame = @login, @name_in_db = @login
                                </a>.Value

        Dim cmd2 As String = <a>
                                EXEC sp_addlogin @loginame = @login, @passwd = @password, @defdb = N'master'
                                EXEC master.dbo.sp_defaultdb @loginame = @login, @defdb = N'master'
                                EXEC dbo.sp_grantdbaccess @loginame = @login, @name_in_db = @login
                                </a>.Value

        ' A backslash marks a Windows login, which sp_grantlogin grants without a password. Any
        ' other login is created as a SQL login with @password. Login must not be Nothing here,
        ' because Contains runs before the String.Empty fallbacks below.
        If user.Login.Contains("\") Then
            q.CommandText = cmd1
        Else
            q.CommandText = cmd2
        End If
        q.Parameters.AddWithValue("@login", If(user.Login, String.Empty))
        q.Parameters.AddWithValue("@password", If(user.Password, String.Empty))
        Try
            q.ExecuteNonQuery()
        Catch ex As SqlException
            ' Only the errors for an existing login or user are ignored. Any other SqlException goes back to the caller.
            If ex.Number = 15025 OrElse ex.Number = 15023 Then
                'user already present in db
            Else
                Throw ex
            End If
        End Try
    End Sub
    Public Function Delete(user As DatabaseUser) As Boolean
        Dim q As New SqlCommand(String.Empty, cn)
        Dim cmd2 As String = <a>
                                    EXEC sp_revokedbaccess @username
                                    DROP LOGIN [{0}]
                               </a>.Value

        ' The login is formatted into DROP LOGIN with brackets and doubled ']', while the user
        ' name goes in as @username. Errors propagate, so any return is True.
        q.CommandText = String.Format(cmd2, If(user.Login, String.Empty).Replace("]", "]]"))
        q.Parameters.AddWithValue("@username", If(user.Username, String.Empty))
        q.ExecuteNonQuery()
        Return True
    End Function
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
End Class
