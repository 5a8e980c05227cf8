' Holds a restriction group's ID and name, filled from the ID and Name columns of a result row.
Imports System.Reflection

<Obfuscation(Exclude:=True)> Public Class RestrictionGroup

    Public Property ID As Integer
    Public Property Name As String

    Public Sub New()
    End Sub


    Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)
        With rs
            ID = .Item("ID")
            Name = .Item("Name")
        End With
    End Sub


    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
