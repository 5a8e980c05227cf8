' Manages a database user's role memberships and PBX and department permissions, and enables,
' disables or checks the user's server login, all over the connection passed to the constructor.
' Roles come from the system procedures sp_helprole and sp_helprolemember. Permissions go through
' the ab_mc_permission procedures as lists of object IDs, one list per permission type. The Fill
' methods copy those results onto a DatabaseUser.
Imports Microsoft.Data.SqlClient
Public Class DatabasePermissions

    Private cn As SqlConnection
    Public Const PermissionNoRestrictions As Integer = -1

    Public Function ListRoles() As List(Of String)
        Dim roles As New List(Of String)
        ' The first result set of sp_helprole has one row per role, and only its RoleName column
        ' is kept, in the order the server returns the rows.
        Using rs = MSSQL.NewCommand(cn, "sp_helprole", False).ExecuteReader(CommandBehavior.SingleResult)
            While rs.Read
                roles.Add(rs("RoleName").ToString)
            End While
        End Using
        Return roles
    End Function

    Public Function RolesOfUser(user As DatabaseUser) As List(Of UserRole)
        ' With no parameters, sp_helprolemember lists the members of every role, so the rows are
        ' filtered here by MemberName matching user.Username.
        Dim q = MSSQL.NewCommand(cn, "sp_helprolemember", False)
        Dim userroles As New List(Of UserRole)
        Using rs = q.ExecuteReader(CommandBehavior.SingleResult)
            While rs.Read
                If rs("MemberName").ToString = user.Username Then
                    userroles.Add(New UserRole(rs("DbRole").ToString))
                End If
            End While
        End Using
        Return userroles
    End Function

    Public Function PermissionsOfUser(user As DatabaseUser, PermissionType As enumPermissionType) As List(Of Int32)
        Dim l As New List(Of Int32)
        ' On any error the exception reaches the caller, and no partial list is returned.
        Dim q = MSSQL.NewCommand(cn, "ab_mc_permissionlist", True)
        Try
            ' An empty Username is sent as DBNull. The surrounding Try discards any failure of
            ' this assignment, and the procedure still runs.
            q.Parameters("@username").Value = If(user.Username.Length > 0, CType(user.Username, Object), DBNull.Value)
        Catch ex As Exception

        End Try
        Using rs = q.ExecuteReader(CommandBehavior.SingleResult)
            While rs.Read
                ' Rows are filtered again on the client by user name and permission type, so each
                ' call yields the object IDs of one type only.
                If rs("UserName").ToString = user.Username And CInt(rs("Type")) = PermissionType Then
                    l.Add(CInt(rs("ObjectID")))
                End If
            End While
        End Using
        q = Nothing
        Return l
    End Function

    Public Sub FillRolesOfUser(user As DatabaseUser)
        user.Roles = RolesOfUser(user)
    End Sub

    Public Sub FillPBXsAndDepartmentsOfUser(user As DatabaseUser)
        ' Runs the permission procedure twice, once per type, to fill PBXs and Departments
        ' separately.
        user.PBXs = PermissionsOfUser(user, enumPermissionType.PBXPermission)
        user.Departments = PermissionsOfUser(user, enumPermissionType.DepartmentPermission)
    End Sub

    Public Function AddRoleMember(user As DatabaseUser, RoleName As String) As Boolean
        Dim q = MSSQL.NewCommand(cn, "sp_addrolemember", False)
        Try
            q.Parameters.Add(New SqlParameter("@ret", SqlDbType.Int) With {.Direction = ParameterDirection.ReturnValue})
            q.Parameters.AddWithValue("@rolename", RoleName)
            q.Parameters.AddWithValue("@membername", user.Username)
            q.ExecuteNonQuery()
            Return CInt(q.Parameters(0).Value) = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DropRoleMember(user As DatabaseUser, RoleName As String) As Boolean
        ' Uses the same rule as AddRoleMember: True only when sp_droprolemember returns status 0.
        Dim q = MSSQL.NewCommand(cn, "sp_droprolemember", False)
        Try
            q.Parameters.Add(New SqlParameter("@ret", SqlDbType.Int) With {.Direction = ParameterDirection.ReturnValue})
            q.Parameters.AddWithValue("@rolename", RoleName)
            q.Parameters.AddWithValue("@membername", user.Username)
            q.ExecuteNonQuery()
            Return CInt(q.Parameters(0).Value) = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddPermission(user As DatabaseUser, PermissionType As enumPermissionType, ObjectID As Integer) As Boolean
        Dim q = MSSQL.NewCommand(cn, "ab_mc_permissionadd", True)
        Try
            ' Parameters are assigned by name, not added, so they must already exist on the
            ' command returned by MSSQL.NewCommand. A missing one throws, and the method returns
            ' False.
            q.Parameters("@type").Value = PermissionType
            q.Parameters("@objectid").Value = ObjectID
            q.Parameters("@username").Value = user.Username
            q.ExecuteNonQuery()
            Return CInt(q.Parameters(0).Value) = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DropPermission(user As DatabaseUser, PermissionType As enumPermissionType, ObjectID As Integer) As Boolean
        Dim q = MSSQL.NewCommand(cn, "ab_mc_permissiondelete", True)
        Try
            q.Parameters("@type").Value = PermissionType
            ' Unlike AddPermission, an ObjectID of 0 is sent as DBNull rather than as 0.
            q.Parameters("@objectid").Value = If(ObjectID = 0, DBNull.Value, CType(ObjectID, Object))
            q.Parameters("@username").Value = user.Username
            q.ExecuteNonQuery()
            Return CInt(q.Parameters(0).Value) = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub LockLogin(NewUser As DatabaseUser, Disable As Boolean)
        ' The login name cannot be a parameter in ALTER LOGIN. It is bracket-quoted, with each ']'
        ' doubled. Disable True disables the login and False enables it. Errors propagate.
        Dim q = New SqlCommand(String.Format("ALTER LOGIN [{0}] {1}", If(NewUser.Login, String.Empty).Replace("]", "]]"), If(Disable = False, "ENABLE", "DISABLE")), cn)
        q.ExecuteNonQuery()
    End Sub

    Public Function IsLoginDisabled(NewUser As DatabaseUser) As Boolean
        Try
            ' sys.sql_logins lists only SQL Server authentication logins, so a Windows login finds
            ' no row and reads as enabled. A missing row or any error also returns False.
            Dim q = New SqlCommand("SELECT is_disabled FROM sys.sql_logins WHERE name=@name", cn)
            q.Parameters.AddWithValue("@name", NewUser.Login)
            Using rs = q.ExecuteReader(CommandBehavior.SingleRow)
                If rs.Read Then
                    Return CBool(rs(0))
                Else
                    Return False
                End If
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
End Class
