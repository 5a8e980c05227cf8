' Small base types filled from a SqlDataReader: the ID column, plus a Name column in the derived
' class. A Nothing reader leaves both at their defaults.
Imports QuataRo.Tariscope.DAL
Imports Microsoft.Data.SqlClient

Namespace Global.Tariscope.DAL
Public Class TariscopeBase
    Property ID As Integer

    Sub New()

    End Sub

    Sub New(ID As Integer)
        Me.ID = ID
    End Sub

    Sub New(rs As SqlDataReader)
        With rs
            If rs IsNot Nothing Then
                ' Item returns Object, which is converted to Integer implicitly, so a DBNull ID
                ' fails the conversion.
                ID = .Item("ID")
            End If
        End With
    End Sub

End Class

Public Class TariscopeBaseWithName
    Inherits TariscopeBase
    Property Name As String

    Sub New(rs As SqlDataReader)
        MyBase.New(rs)
        If rs IsNot Nothing Then
            With rs
                Name = .Item("Name").ToString
            End With
        End If
    End Sub


End Class
End Namespace
