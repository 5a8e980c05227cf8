' Maps the department tree to the database. It lists roots, children and node subtrees, reads,
' adds, saves, moves and deletes departments, and keeps each department's list of head
' subscribers. Most calls go through stored procedures; the head-subscriber and subtree queries
' are inline parameterized SQL. Several reads catch every exception and return an empty or partial
' list, while writes let errors reach the caller.
Imports Microsoft.Data.SqlClient

Public Class Departments
    ''' <summary>
    ''' Kept across Find calls, so the name-lookup command is created once per instance.
    ''' </summary>
    Private cmdDepartmentIDForName As SqlCommand
    Private cn As SqlConnection

    ''' <summary>
    ''' These names match the columns Department.Read uses for its two count properties.
    ''' </summary>
    Public Const FieldDepartmentsCount As String = "DepartmentsCount"
    Public Const FieldAbonentsCount As String = "AbonentsCount"
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Tries the root procedure first and falls back to the list procedure on any exception.
    ''' Rows read before a failure are dropped before the fallback runs, so only the fallback's
    ''' rows are in the result.
    ''' </summary>
    Public Function Load(ParentNodeID As Integer, IsNode As Boolean) As List(Of Department)
        Dim list = New List(Of Department)
        Try
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentroot", True)
            ' @nodeid is set only for a positive node. For zero or less it keeps whatever value
            ' the command was built with.
            If ParentNodeID > 0 Then
                cmd.Parameters("@nodeid").Value = ParentNodeID
            End If
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    list.Add(New Department(rs))
                End While
            End Using
            Return list
        Catch
            ' The fallback calls the list procedure with @parentid fixed at 0 and the given node.
            list.Clear()
            Try
                Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentlist", True)
                cmd.Parameters("@nodeid").Value = ParentNodeID
                cmd.Parameters("@parentid").Value = 0
                Using rs As SqlDataReader = cmd.ExecuteReader
                    While rs.Read
                        list.Add(New Department(rs))
                    End While
                End Using
                Return list
            Catch
                ' If the fallback fails too, any rows it read before the failure are still
                ' returned.
                Return list
            End Try
        End Try
    End Function
    Public Function Load(ParentItem As Department) As List(Of Department)
        Dim list = New List(Of Department)
        ' A missing connection throws before any command is made. The parent's ID is the filter,
        ' and @nodeid is sent as 0.
        If cn IsNot Nothing Then
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentlist", True)
            cmd.Parameters("@parentid").Value = ParentItem.ID
            cmd.Parameters("@nodeid").Value = 0
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    list.Add(New Department(rs))
                End While
            End Using
            Return list
        Else
            Throw New Exception("Please set valid connection")
        End If

    End Function


    Public Function LoadAll(NodeID As Integer, RootDepartment As Integer) As List(Of Department)
        Dim list = New List(Of Department)
        If cn IsNot Nothing Then
            ' Returns the node's departments whose IDs are in the set that the database function
            ' gives for the root department. Both values are bound as parameters.
            Dim cmd As New SqlCommand("SELECT * FROM Departments WHERE NodeID=@nodeid And ID IN (SELECT ID FROM dbo.ab_getdepartmentsfordepartment(@rootdepartment))", cn)
            cmd.Parameters.AddWithValue("@nodeid", NodeID)
            cmd.Parameters.AddWithValue("@rootdepartment", RootDepartment)
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    list.Add(New Department(rs))
                End While
            End Using
            Return list
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    Public Function LoadSubordinates(AbonentID As Integer) As List(Of Department)
        Try
            ' Departments in which the abonent is listed as a head. MSSQL.GetList builds the list
            ' from the reader, and any error gives an empty list.
            Dim cmd As New SqlCommand("Select * FROM Departments WHERE ID = ANY(SELECT DepartmentID FROM dbo.DepartmentHeads WHERE SubscriberID=@abonentid)", cn)
            cmd.Parameters.AddWithValue("@abonentid", AbonentID)

            Using rs = cmd.ExecuteReader
                Return MSSQL.GetList(Of Department)(rs)
            End Using
        Catch
            Return New List(Of Department)
        End Try
    End Function

    ''' <summary>
    ''' A NULL LastName is skipped. Any other error makes the Catch return an empty list for the
    ''' whole department.
    ''' </summary>
    Public Function LoadHeadAbonents(DepartmentID As Integer) As List(Of String)
        Try
            Dim lst = New List(Of String)
            Dim cmd As New SqlCommand("Select LastName FROM dbo.Abonents WHERE ID = ANY(SELECT SubscriberID FROM dbo.DepartmentHeads WHERE DepartmentID=@departmentID)", cn)
            cmd.Parameters.AddWithValue("@departmentID", DepartmentID)

            Using rs = cmd.ExecuteReader
                While rs.Read
                    If Not rs.IsDBNull(0) Then lst.Add(rs.GetString(0))
                End While
            End Using

            Return lst
        Catch
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Checks before inserting, so calling again with the same pair adds no second row. Errors
    ''' are passed to the caller.
    ''' </summary>
    Public Sub AddHeadSubscriber(DepartmentID As Integer, SubscriberID As Integer)
        Dim lst = New List(Of Integer)
        Dim cmd As New SqlCommand("SELECT * FROM dbo.DepartmentHeads WHERE DepartmentID=@departmentID AND SubscriberID=@subscriberID", cn)
        cmd.Parameters.AddWithValue("@departmentID", DepartmentID)
        cmd.Parameters.AddWithValue("@subscriberID", SubscriberID)

        ' The reader is closed before the INSERT runs on the same connection. The rows read are
        ' used only for their count.
        Using rs = cmd.ExecuteReader
            While rs.Read
                lst.Add(rs.GetInt32(0))
            End While
        End Using

        If lst.Count > 0 Then
            Return
        End If

        Dim cmd2 As New SqlCommand("INSERT INTO dbo.DepartmentHeads(DepartmentID,SubscriberID) VALUES (@departmentID,@subscriberID)", cn)
        cmd2.Parameters.AddWithValue("@departmentID", DepartmentID)
        cmd2.Parameters.AddWithValue("@subscriberID", SubscriberID)
        cmd2.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Deletes only the first matching row. Any further rows for the same pair remain. Errors
    ''' are passed to the caller.
    ''' </summary>
    Public Sub RemoveHeadSubscriber(DepartmentID As Integer, SubscriberID As Integer)
        Dim lst = New List(Of Integer)
        Dim cmd As New SqlCommand("SELECT ID FROM dbo.DepartmentHeads WHERE DepartmentID=@departmentID AND SubscriberID=@subscriberID", cn)
        cmd.Parameters.AddWithValue("@departmentID", DepartmentID)
        cmd.Parameters.AddWithValue("@subscriberID", SubscriberID)

        Using rs = cmd.ExecuteReader
            While rs.Read
                lst.Add(rs.GetInt32(0))
            End While
        End Using

        If lst.Count > 0 Then
            Dim cmd2 As New SqlCommand("DELETE FROM dbo.DepartmentHeads WHERE ID=@ID", cn)
            ' lst(0) is the first ID the SELECT returned. Since no order is given, which row that
            ' is depends on the server.
            cmd2.Parameters.AddWithValue("@ID", lst(0))
            cmd2.ExecuteNonQuery()
        End If
    End Sub

    Public Function Details(ID As Integer) As Department
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentdetails", True)
        cmd.Parameters("@id").Value = ID
        Using rs As SqlDataReader = cmd.ExecuteReader
            If rs.Read Then
                Return New Department(rs)
            End If
        End Using
        Return Nothing
    End Function

    Public Function Add(ParentID As Integer, Name As String) As Department
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_departmentadd", True)
        cmd.Parameters("@parentid").Value = ParentID
        cmd.Parameters("@name").Value = DALHelper.ValidateParameter(Name)
        cmd.ExecuteNonQuery()
        ' The new ID from the first parameter is reloaded through Details. The caller gets the row
        ' as stored, or Nothing if Details finds no row with that ID.
        Return Details(CInt(cmd.Parameters(0).Value))
    End Function

    Public Function Save(itm As Department) As Integer
        ' Only name, description and address are sent, so parent and node stay as they are. The
        ' item's own ID is returned whatever the procedure did.
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_departmentsave", True)
        cmd.Parameters("@id").Value = itm.ID
        cmd.Parameters("@name").Value = itm.Name
        cmd.Parameters("@description").Value = itm.Description
        cmd.Parameters("@address").Value = itm.Address
        cmd.ExecuteNonQuery()
        Return itm.ID
    End Function

    Public Function Delete(itm As Department) As Boolean
        Return Delete(itm.ID)
    End Function

    Public Function Delete(ID As Integer) As Boolean
        ' An ID of zero or less returns False without touching the database.
        If ID > 0 Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_departmentdelete", True)
            cmd.Parameters("@id").Value = ID
            cmd.ExecuteNonQuery()
            Return CInt(cmd.Parameters(0).Value) > 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks up a department by name under one parent and returns the command's first parameter
    ''' after execution.
    ''' </summary>
    Public Function Find(Name As String, ParentID As Integer) As Integer
        If cmdDepartmentIDForName Is Nothing Then
            cmdDepartmentIDForName = MSSQL.NewCommand(cn, "ab_mc_departmentidforname", True)
        End If
        With cmdDepartmentIDForName
            .Parameters("@parentid").Value = ParentID
            .Parameters("@name").Value = Name
            .ExecuteNonQuery()
        End With
        Return CInt(cmdDepartmentIDForName.Parameters(0).Value)
    End Function

    Public Function Load() As List(Of Department)
        Dim list = New List(Of Department)
        ' Unlike the node overload, errors are swallowed without clearing the list, so any rows
        ' read before a failure are returned.
        Try

            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentroot", True)
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    list.Add(New Department(rs))
                End While
            End Using
        Catch
        End Try
        Return list
    End Function

    Public Sub MoveTo(ID As Integer, NewDepartmentID As Integer)
        ' Parameters go in through AddWithValue, and errors reach the caller.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentmove", False)
        cmd.Parameters.AddWithValue("@id", ID)
        cmd.Parameters.AddWithValue("@newparentid", NewDepartmentID)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Each call returns a new instance with its own cached Find command.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Departments
        Return New Departments(cn)
    End Function

End Class
