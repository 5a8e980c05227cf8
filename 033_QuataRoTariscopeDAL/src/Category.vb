' A profile category that maps one row, holds its child categories, and saves or deletes itself on
' a connection passed to each call. Save picks update or insert by ID. After an insert it calls
' itself again, so the fields the add procedure does not take are stored through the update
' procedure. Every constructor creates the Categories list, so callers can add children without a
' null check.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports System.Reflection

''' <summary>
''' Kategoria profilu
''' </summary>
''' <remarks></remarks>
<Serializable, Obfuscation(Exclude:=True)> _
Public Class Category
    Inherits EntityBase

    Public Const Empty As Integer = 1
    Public Property Name As String
    Public Property Color As Integer
    Public Property Description As String
    Public Property Active As Boolean
    Public Property ParentID As Integer?
    Public Property Type As CategoryType
    ''' <summary>
    ''' Not read from the row. It is filled by the tree-building code in Categories.
    ''' </summary>
    Public Property Categories As List(Of Category)

    Public Sub New()
        MyBase.New()
        Categories = New List(Of Category)
    End Sub

    Public Sub New(ByVal Name As String, ByVal Description As String)
        MyBase.New()
        Categories = New List(Of Category)
        Me.Name = Name
        Me.Description = Description
    End Sub

    Public Sub New(ByVal rs As SqlDataReader)
        MyBase.New()
        Categories = New List(Of Category)
        ' The base columns are read first, and the reader must already be positioned on a row.
        MyBase.Read(rs)

        Me.Name = DataReader.GetStringValue(rs, "Name")
        Me.Color = DataReader.GetInt32Value(rs, "Color")
        Me.Description = DataReader.GetStringValue(rs, "Description")
        Me.ParentID = DataReader.GetNullableInt32(rs, "ParentID")
        ' The integer column is assigned straight to the CategoryType enum.
        Me.Type = DataReader.GetInt32Value(rs, "Type")
    End Sub

    ''' <summary>
    ''' Add or modify the category
    ''' </summary>
    ''' <param name="cn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal cn As SqlConnection) As Integer
        ' The update branch returns ExecuteNonQuery's affected-row count, not an ID.
        If Me.ID > 0 Then
            'you can’t change your parent.
            '(only at the price of rearrangement in the structure)
            With NewCommand(cn, "ab_mc_categorysave", True)
                .Parameters("@id").Value = Me.ID
                .Parameters("@name").Value = Me.Name
                .Parameters("@description").Value = Me.Description
                .Parameters("@type").Value = Me.Type
                Return .ExecuteNonQuery()
            End With

        Else
            With NewCommand(cn, "ab_mc_categoryadd", True)
                .Parameters("@name").Value = Me.Name
                .Parameters("@type").Value = CInt(Me.Type)
                Try
                    ' When ParentID is Nothing, the comparison gives Nothing, which If treats as
                    ' not true, so DBNull is sent. The same happens for 0 or a negative value.
                    If Me.ParentID > 0 Then
                        .Parameters("@parentid").Value = Me.ParentID
                    Else
                        .Parameters("@parentid").Value = DBNull.Value
                    End If

                Catch ex As Exception
                End Try
                .ExecuteNonQuery()
                Me.ID = .Parameters.Item(0).Value
                ' The add procedure receives no description. With ID now above zero, this second
                ' Save takes the update branch and stores Description along with the other fields.
                Me.Save(cn)
                Return Me.ID
            End With
        End If
    End Function

    ''' <summary>
    ''' Usuwa kategorie
    ''' </summary>
    ''' <param name="cn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal cn As SqlConnection) As Boolean
        With NewCommand(cn, "ab_mc_categorydelete", True)
            .Parameters("@id").Value = Me.ID
            .ExecuteNonQuery()
            ' A first-parameter value above zero counts as deleted.
            Return CInt(.Parameters.Item(0).Value) > 0
        End With
    End Function

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
