Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Routines from table [Tac_Categories]
''' Partial definitions of profile categories
''' </summary>
''' <remarks></remarks>
Public Class Categories
    Private ReadOnly cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Load the entire category structure
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Load() As List(Of Category)
        Load = New List(Of Category)

        ' The command type is set here because this command is built directly, not through
        ' NewCommand.
        With New SqlCommand("ab_mc_categorydetails", Me.cn)
            .CommandType = CommandType.StoredProcedure
            Using rs = .ExecuteReader()
                While rs.Read()
                    Load.Add(New Category(rs))
                End While
            End Using
        End With

        'i am browsing the root category list from the downloaded list
        'i build two-level structures, for each category i check the list of underlings from the entire population

        Dim ret As New List(Of Category)
        ' Only rows whose ParentID is null become roots. A row whose parent ID is absent from
        ' the result is not returned at any level.
        For Each itm In Load
            If itm.ParentID Is Nothing Then
                ret.Add(itm)
                ' GetSubCategories also fills each child's own children recursively, so
                ' nesting can go deeper than two levels.
                For Each subItem In GetSubCategories(Load, itm.ID)
                    itm.Categories.Add(subItem)
                Next
            End If
        Next
        ' The function-name variable still holds the flat list. Only the roots are returned.
        Return ret
    End Function

    ''' <summary>
    ''' Load the entire category structure
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadList() As List(Of Category)
        ' The flat list is returned as read, and every Categories list is left empty.
        LoadList = New List(Of Category)

        With New SqlCommand("ab_mc_categorylist", Me.cn)
            .CommandType = CommandType.StoredProcedure
            Using rs = .ExecuteReader()
                While rs.Read()
                    LoadList.Add(New Category(rs))
                End While
            End Using
        End With
    End Function

    ''' <summary>
    ''' Details of category
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Details(ByVal ID As Integer) As Category
        With NewCommand(Me.cn, "ab_mc_categorydetails", True)
            .Parameters("@id").Value = ID
            Using rs = .ExecuteReader()
                ' A missing ID gives Nothing here.
                Return If(rs.Read(), New Category(rs), Nothing)
            End Using
        End With
    End Function

    ''' <summary>
    ''' browse the list of categories
    ''' find the children of the indicated parent
    ''' </summary>
    ''' <param name="AllCategories"></param>
    ''' <param name="ParentID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSubCategories(ByVal AllCategories As List(Of Category), ByVal ParentID As Integer) As List(Of Category)
        GetSubCategories = New List(Of Category)
        For Each itm In AllCategories
            ' A null ParentID compared with a number yields Nothing, which If treats as False,
            ' so root rows never match.
            If itm.ParentID = ParentID Then
                GetSubCategories.Add(itm)
                ' Each match rescans the whole list, so the cost grows with list size times
                ' node count. ParentID links must not form a loop, or the recursion never
                ' ends.
                If itm.ParentID IsNot Nothing Then itm.Categories = GetSubCategories(AllCategories, itm.ID)
            End If
        Next
    End Function

    ''' <summary>
    ''' Add a category
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <param name="Description"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal Name As String, ByVal Description As String, ByVal Type As CategoryType) As Integer
        ' No parent is passed, so where the category lands is left to the procedure.
        With NewCommand(Me.cn, "ab_mc_categoryadd", True)
            With .Parameters
                .Item("@name").Value = Name
                .Item("@description").Value = Description
                .Item("@type").Value = CInt(Type)
            End With
            .ExecuteNonQuery()
            Add = .Parameters.Item(0).Value
        End With
    End Function

    Public Shared Function Instance(cn As SqlConnection) As Categories
        Return New Categories(cn)
    End Function
End Class
