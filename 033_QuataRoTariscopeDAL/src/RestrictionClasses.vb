''' <summary>
''' Runs stored procedures on the connection passed to the constructor to list, add, save and delete
''' restriction classes and restriction groups. Read methods turn each result row into a
''' RestrictionClassItem or a RestrictionGroup. Write methods set named parameters and then either
''' report the command's first parameter after execution or simply return True. Commands come from
''' MSSQL.NewCommand, and this class only stores the connection; it never opens or closes it.
''' </summary>
Public Class RestrictionClasses

    Private cn As Microsoft.Data.SqlClient.SqlConnection

    Public Sub New(cn As Microsoft.Data.SqlClient.SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Parameters are looked up by name rather than added, so they must already exist on the
    ''' command. An id or NodeID of zero or less leaves that parameter untouched, as the command set
    ''' it up.
    ''' </summary>
    Public Function Details(Optional id As Integer = 0, Optional NodeID As Integer = 0) As List(Of RestrictionClassItem)
        Dim lst As New List(Of RestrictionClassItem)
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclassdetails", True)
            If id > 0 Then
                .Parameters("@id").Value = id
            End If
            If NodeID > 0 Then
                .Parameters("@nodeid").Value = NodeID
            End If
            Using rs = .ExecuteReader
                Do While rs.Read
                    lst.Add(New RestrictionClassItem(rs))
                Loop
            End Using
        End With
        Return lst
    End Function

    Public Function ListRestrictionClasses(PBXID As Integer) As List(Of RestrictionClassItem)
        Dim lst As New List(Of RestrictionClassItem)
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclasslist", True)
            .Parameters("@pbxid").Value = PBXID
            Using rs = .ExecuteReader
                Do While rs.Read
                    lst.Add(New RestrictionClassItem(rs))
                Loop
            End Using
        End With
        Return lst
    End Function

    ''' <summary>
    ''' Returns True whenever the procedure runs without throwing; a failing call raises an
    ''' exception rather than returning False. PBXID and GroupID are not sent.
    ''' </summary>
    Public Function Save(itm As RestrictionClassItem) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclasssave", True)
            .Parameters("@ID").Value = itm.ID
            .Parameters("@categorieslist").Value = itm.CategoriesList
            .Parameters("@description").Value = itm.Description
            .Parameters("@restrictclass").Value = itm.RestrictClass
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' The new record's value is read back from the command's first parameter after execution and
    ''' converted implicitly to Integer.
    ''' </summary>
    Public Function Add(PBXID As Integer, CategoriesList As String, Description As String, RestrictClass As String) As Integer
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclassesadd", True)
            .Parameters("@pbxid").Value = PBXID
            .Parameters("@categorieslist").Value = CategoriesList
            .Parameters("@description").Value = Description
            .Parameters("@restrictclass").Value = RestrictClass
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    Public Function AddRestrictionClass(PBXID As Integer, GroupID As Integer) As Integer
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclassadd", True)
            .Parameters("@pbxid").Value = PBXID
            .Parameters("@groupid").Value = GroupID
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    Public Function AddRestrictionGroup(Name As String) As Integer
        With MSSQL.NewCommand(cn, "ab_mc_restrictiongroupadd", True)
            .Parameters("@name").Value = Name
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' Unlike the other readers, this one turns rows into RestrictionGroup objects through their
    ''' SqlDataReader constructor.
    ''' </summary>
    Public Function RestrictionGroupDetails(Optional id As Integer = 0) As List(Of RestrictionGroup)
        Dim lst As New List(Of RestrictionGroup)
        With MSSQL.NewCommand(cn, "ab_mc_restrictiongroupdetails", True)
            If id > 0 Then
                .Parameters("@id").Value = id
            End If
            Using rs As Microsoft.Data.SqlClient.SqlDataReader = .ExecuteReader()
                Do While rs.Read()
                    lst.Add(New RestrictionGroup(rs))
                Loop
            End Using
        End With
        Return lst
    End Function

    ''' <summary>
    ''' Uses the same procedure as ListRestrictionClasses, but both filters are optional. The list
    ''' is built through MSSQL.GetList rather than the RestrictionClassItem record constructor.
    ''' </summary>
    Public Function RestrictionGroupClasses(Optional ByVal id As Integer = 0, Optional PBXID As Integer = 0) As List(Of RestrictionClassItem)
        Dim lst As New List(Of RestrictionClassItem)
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclasslist", True)
            If id > 0 Then
                .Parameters("@id").Value = id
            End If
            If PBXID > 0 Then
                .Parameters("@pbxid").Value = PBXID
            End If
            Using rs As Microsoft.Data.SqlClient.SqlDataReader = .ExecuteReader()
                lst = MSSQL.GetList(Of RestrictionClassItem)(rs)
            End Using
        End With
        Return lst
    End Function

    Public Function SaveRestrictionGroup(id As Integer, Name As String) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_restrictiongroupsave", True)
            .Parameters("@id").Value = id
            .Parameters("@name").Value = Name
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs the same procedure as DeleteRestrictionClass. Returns True only when the first
    ''' parameter comes back greater than zero, so 1 gives True and 0 gives False.
    ''' </summary>
    Public Function Delete(id As Integer) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclassdelete", True)
            .Parameters("@id").Value = id
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function DeleteRestrictionClass(id As Integer) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_restrictionclassdelete", True)
            .Parameters("@id").Value = id
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    ''' <summary>
    ''' Returns True only when the first parameter comes back above zero after the group delete
    ''' runs.
    ''' </summary>
    Public Function DeleteRestrictionGroup(id As Integer) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_restrictiongroupdelete", True)
            .Parameters("@id").Value = id
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function
    

    ''' <summary>
    ''' Same as calling the constructor; each call creates a new wrapper around the given
    ''' connection.
    ''' </summary>
    Public Shared Function Instance(cn As Microsoft.Data.SqlClient.SqlConnection) As RestrictionClasses
        Return New RestrictionClasses(cn)
    End Function

End Class
