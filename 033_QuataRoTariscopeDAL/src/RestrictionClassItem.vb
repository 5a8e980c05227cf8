' Holds one restriction class row whose CategoriesList is a comma-separated string of integer
' category IDs, and lets callers test or toggle a single ID in that string. Read fills the fields
' after the base ones, and SetCategory rewrites CategoriesList in place, so a later save sends the
' edited list.
Imports System.Reflection

<Obfuscation(Exclude:=True)> Public Class RestrictionClassItem
    Inherits EntityBase

    Public Property Description As String
    Public Property PBXID As Integer
    Public Property CategoriesList As String
    Public Property RestrictClass As String
    Public Property GroupID As Integer

    Public Sub New()
    End Sub


    Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Public Overrides Function ToString() As String
        Return Description
    End Function

    Friend Overrides Sub Read(rs As System.Data.IDataRecord)
        MyBase.Read(rs)
        Description = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Description")
        PBXID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "PBXID")
        CategoriesList = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "CategoriesList")
        RestrictClass = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "RestrictClass")
        GroupID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "GroupID")
    End Sub

    ''' <summary>
    ''' Parses CategoriesList on every call and skips empty and non-numeric pieces, so "3,,x,7"
    ''' yields 3 and 7 and IsCategorySet(7) is True. CategoriesList must not be Nothing, because
    ''' Split is called on it.
    ''' </summary>
    Public Function IsCategorySet(CategoryID As Integer) As Boolean
        Dim lst As New List(Of Integer)
        For Each c In CategoriesList.Split(","c)
            Try
                If Not String.IsNullOrEmpty(c) Then
                    lst.Add(CInt(c))
                End If
            Catch
            End Try
        Next
        Return lst.Contains(CategoryID)
    End Function

    ''' <summary>
    ''' Rebuilds the string from the IDs that parse, so unparseable pieces are dropped. For example,
    ''' "3,x,7" with SetCategory(5, True) becomes "3,7,5", and SetCategory(3, False) then gives
    ''' "7,5".
    ''' </summary>
    Public Sub SetCategory(CategoryId As Integer, Value As Boolean)
        Dim lst As New List(Of Integer)
        For Each c In CategoriesList.Split(","c)
            Try
                lst.Add(CInt(c))
            Catch
            End Try
        Next
        If Value Then
            If Not lst.Contains(CategoryId) Then lst.Add(CategoryId)
        Else
            If lst.Contains(CategoryId) Then lst.Remove(CategoryId)
        End If
        CategoriesList = String.Join(",", lst.ConvertAll(Of String)(Function(x) x.ToString).ToArray)
    End Sub
End Class
