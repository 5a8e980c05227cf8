' Generic data access for one entity type through stored procedures named ab_mc_, then the entity
' name, then an action suffix. Add and Save copy each input parameter from the item's property
' with the same name, using reflection. Add then reloads the row through Details. All calls share
' the connection the caller passes in.
Imports System.Reflection
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.MSSQL


Public Class EntityController(Of T As {EntityBase, New})
    Private EntityName As String
    Private cn As SqlConnection
    Sub New(EntityName As String, cn As SqlConnection)
        Me.cn = cn
        Me.EntityName = EntityName
    End Sub


    Private Shared Function GetPropertyValue(obj As Object, PropName As String) As Object

        ' A parameter with no matching public property makes GetProperty return Nothing, so this
        ' call throws.
        Return obj.GetType().GetProperty(PropName).GetValue(obj, BindingFlags.GetProperty, Nothing, Nothing, Nothing)

    End Function

    Function Details(ID As Integer) As T
        ' For example, EntityName "user" gives ab_mc_userdetails; the code expects the command to
        ' already hold an @id parameter.
        Dim cmd = NewCommand(cn, $"ab_mc_{EntityName}details", True)
        cmd.Parameters("@id").Value = ID

        Using rs = cmd.ExecuteReader
            If rs.Read Then
                Dim ret As New T
                ret.Read(rs)
                Return ret
            End If
        End Using
        ' When no row matches, the method returns Nothing rather than an empty T.
        Return Nothing
    End Function

    Function Add(itm As T) As T
        Dim cmd = NewCommand(cn, $"ab_mc_{EntityName}add", True)
        With cmd
            For Each p As SqlParameter In cmd.Parameters
                If p.Direction = ParameterDirection.Input Or p.Direction = ParameterDirection.InputOutput Then
                    ' Dropping the first character of the parameter name gives the property name,
                    ' so @Name reads itm.Name; the value goes through DALHelper.ValidateParameter
                    ' before it is bound.
                    p.Value = DALHelper.ValidateParameter(GetPropertyValue(itm, p.ParameterName.Substring(1)))
                End If
            Next

            .ExecuteNonQuery()
            ' After execution, the first parameter's value is taken as the new ID, and the stored
            ' row is read back.
            Return Details(.Parameters(0).Value)
        End With
    End Function


    Function Save(itm As T) As Integer
        Dim cmd = NewCommand(cn, $"ab_mc_{EntityName}save", True)

        For Each p As SqlParameter In cmd.Parameters
            If p.Direction = ParameterDirection.Input Or p.Direction = ParameterDirection.InputOutput Then
                p.Value = DALHelper.ValidateParameter(GetPropertyValue(itm, p.ParameterName.Substring(1)))
            End If
        Next

        cmd.ExecuteNonQuery()
        ' The method returns the first parameter's value after execution, not the item.
        Return cmd.Parameters(0).Value
    End Function

    Public Function Delete(itm As T) As Boolean
        Return Delete(itm.ID)
    End Function

    Public Function Delete(ID As Integer) As Boolean
        ' An ID of zero or below skips the database and returns False.
        If ID > 0 Then
            Dim cmd = NewCommand(cn, $"ab_mc_{EntityName}delete", True)
            cmd.Parameters("@id").Value = ID
            cmd.ExecuteNonQuery()
            ' Returns True only when the first parameter comes back greater than zero.
            Return CInt(cmd.Parameters(0).Value) > 0
        Else
            Return False
        End If
    End Function

End Class
