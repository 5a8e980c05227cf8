' Reads and writes rows of the ASP.NET Identity user and role tables directly, with SQL commands
' on a connection passed to AspNetUsers. Load and LoadRoles turn each result row into an
' AspNetUser or an AspNetUserRole, and AssignRole links a user id to a role id in AspNetUserRoles.
' Add creates a user with a new Guid id, a hashed password and an upper-cased email that is stored
' as both the normalized email and the normalized user name. Edit rewrites the same email fields
' and replaces the hash only when a new password is given.
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Shared.Crypto

Public Class AspNetUsers
    Private ReadOnly _cn As Microsoft.Data.SqlClient.SqlConnection
    Public Sub New(cn As Microsoft.Data.SqlClient.SqlConnection)
        _cn = cn
    End Sub

    ''' <summary>
    ''' Returns an empty list when the table has no rows; otherwise one AspNetUser per row, in
    ''' reader order.
    ''' </summary>
    Public Function Load() As List(Of AspNetUser)
        Dim lst = New List(Of AspNetUser)()
        Dim sql = "SELECT * FROM AspNetUsers"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)
        cmd.ExecuteNonQuery()

        Using rs = cmd.ExecuteReader()
            If rs.HasRows Then
                While rs.Read()
                    lst.Add(New AspNetUser(rs))
                End While
            End If
        End Using
        Return lst
    End Function

    Public Function LoadRoles() As List(Of AspNetUserRole)
        Dim lst = New List(Of AspNetUserRole)()
        Dim sql = "SELECT Id, Name FROM AspNetRoles"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)
        cmd.ExecuteNonQuery()

        Using rs = cmd.ExecuteReader()
            If rs.HasRows Then
                While rs.Read()
                    lst.Add(New AspNetUserRole(rs))
                End While
            End If
        End Using
        Return lst
    End Function

    ''' <summary>
    ''' Adds one user-role link row. Both ids are strings, matching the string form of the user ids
    ''' written by Add.
    ''' </summary>
    Public Sub AssignRole(userId As String, roleId As String)
        Dim sql = "
                        INSERT INTO AspNetUserRoles (UserId, RoleId)
                             VALUES (@UserId, @RoleId)"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)
        cmd.Parameters.AddWithValue("@UserId", userId)
        cmd.Parameters.AddWithValue("@RoleId", roleId)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' The email doubles as the login: it is written to Email and UserName, and its upper-case form
    ''' to both NormalizedEmail and NormalizedUserName, so email must not be Nothing. Separate fresh
    ''' Guids fill ConcurrencyStamp and SecurityStamp, lockout end and phone number are NULL, and
    ''' boolean columns get the strings "True" or "False". The returned Guid is the same value
    ''' stored as the Id text.
    ''' </summary>
    Public Function Add(name As String, email As String, password As String) As Guid
        Dim normalizedLoginEmail = email.ToUpper()
        ' The plain password is never stored; only the result of Crypto.HashPassword goes into the
        ' insert.
        Dim passwordHash = Crypto.HashPassword(password, 1000)
        Dim userId = Guid.NewGuid()
        Dim sql = "
                        INSERT INTO AspNetUsers (AccessFailedCount, ConcurrencyStamp, Email, EmailConfirmed, Id, LockoutEnabled, LockoutEnd, NormalizedEmail, NormalizedUserName, PasswordHash, PhoneNumber, PhoneNumberConfirmed, SecurityStamp, TwoFactorEnabled, UserName, Name)
                             VALUES (@AccessFailedCount, @ConcurrencyStamp, @Email, @EmailConfirmed, @Id, @LockoutEnabled, @LockoutEnd, @NormalizedEmail, @NormalizedUserName, @PasswordHash, @PhoneNumber, @PhoneNumberConfirmed, @SecurityStamp, @TwoFactorEnabled, @UserName, @Name)"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)

        cmd.Parameters.AddWithValue("@AccessFailedCount", 0)
        cmd.Parameters.AddWithValue("@ConcurrencyStamp", Guid.NewGuid().ToString)
        cmd.Parameters.AddWithValue("@Email", email)
        cmd.Parameters.AddWithValue("@EmailConfirmed", "False")
        cmd.Parameters.AddWithValue("@Id", userId.ToString())
        cmd.Parameters.AddWithValue("@LockoutEnabled", "True")
        cmd.Parameters.AddWithValue("@LockoutEnd", DBNull.Value)
        cmd.Parameters.AddWithValue("@NormalizedEmail", normalizedLoginEmail)
        cmd.Parameters.AddWithValue("@NormalizedUserName", normalizedLoginEmail)
        cmd.Parameters.AddWithValue("@PasswordHash", passwordHash)
        cmd.Parameters.AddWithValue("@PhoneNumber", DBNull.Value)
        cmd.Parameters.AddWithValue("@PhoneNumberConfirmed", "False")
        cmd.Parameters.AddWithValue("@SecurityStamp", Guid.NewGuid().ToString)
        cmd.Parameters.AddWithValue("@TwoFactorEnabled", "False")
        cmd.Parameters.AddWithValue("@UserName", email)
        cmd.Parameters.AddWithValue("@Name", name)
        cmd.ExecuteNonQuery()

        Return userId
    End Function

    ''' <summary>
    ''' When password is empty, passwordHash stays Nothing and is passed through
    ''' DALHelper.ValidateParameter. If it arrives as NULL, the IsNull in the UPDATE keeps the
    ''' stored hash. The Name column is not touched.
    ''' </summary>
    Public Sub Edit(id As Guid, email As String, Optional password As String = "")
        Dim passwordHash As Object = Nothing
        Dim normalizedLoginEmail = email.ToUpper()
        If password.IsNotEmpty() Then
            passwordHash = Crypto.HashPassword(password, 1000)
        End If

        Dim sql = "UPDATE AspNetUsers
                        SET Email=@Email, NormalizedEmail=@NormalizedEmail, NormalizedUserName=@NormalizedEmail, UserName=@UserName, PasswordHash=IsNull(@PasswordHash, PasswordHash)
                        WHERE Id=@Id;"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)
        cmd.Parameters.AddWithValue("@Email", email)
        cmd.Parameters.AddWithValue("@NormalizedEmail", normalizedLoginEmail)
        cmd.Parameters.AddWithValue("@UserName", email)
        cmd.Parameters.AddWithValue("@NormalizedUserName", normalizedLoginEmail)
        cmd.Parameters.AddWithValue("@PasswordHash", DALHelper.ValidateParameter(passwordHash))
        cmd.Parameters.AddWithValue("@Id", id.ToString())
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub Delete(id As Guid)
        Dim sql = "DELETE FROM AspNetUsers
                        WHERE Id=@Id;"
        Dim cmd = New Microsoft.Data.SqlClient.SqlCommand(sql, _cn)
        cmd.Parameters.AddWithValue("@Id", id.ToString())
        cmd.ExecuteNonQuery()
    End Sub
End Class

''' <summary>
''' Columns do not map one-to-one onto property names: the Name column fills UserName, and the
''' UserName column (the login email written by Add) fills Login.
''' </summary>
Public Class AspNetUser

    Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)
        Email = DataReader.GetStringValue(rs, "Email")
        Id = DataReader.GetStringValue(rs, "Id")
        UserName = DataReader.GetStringValue(rs, "Name")
        Login = DataReader.GetStringValue(rs, "UserName")
        AllowedDepartments = DataReader.GetStringValue(rs, "AllowedDepartments")
        AllowedDevices = DataReader.GetStringValue(rs, "AllowedDevices")
    End Sub

    Public Property Email As String
    Public Property Id As String
    Public Property UserName As String
    Public Property Name As String
    Public Property Login As String
    Public Property AllowedDepartments As String
    Public Property AllowedDevices As String
End Class

''' <summary>
''' A role's id and name. ToString returns the name, so a list of roles shows their names when
''' displayed as text.
''' </summary>
Public Class AspNetUserRole

    Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)
        Id = DataReader.GetStringValue(rs, "Id")
        Name = DataReader.GetStringValue(rs, "Name")
    End Sub

    Sub New(id As String, name As String)
        Me.Id = id
        Me.Name = name
    End Sub

    Public Property Id As String
    Public Property Name As String

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
