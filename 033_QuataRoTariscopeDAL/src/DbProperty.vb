' Holds one key/value setting row with an optional description. It is built either empty or from
' the current row of an open SqlDataReader, which reads the Key, Value and Description columns by
' name.
Imports Microsoft.Data.SqlClient

<System.Serializable()> _
<System.Reflection.Obfuscation(Exclude:=True)> _
    Public Class DbProperty
    Public Key As String = String.Empty
    Public Value As String = String.Empty

    Private pDescription As String = String.Empty

    Public Sub New(ByVal rs As SqlDataReader)
        With rs
            Key = .Item("Key").ToString
            Value = .Item("Value").ToString
            Description = .Item("Description").ToString
        End With
    End Sub

    Public Sub New()
    End Sub

    Public Property Description() As String
        Get
            ' An unset or empty description falls back to the key, so such a row displays its Key.
            If String.IsNullOrEmpty(pDescription) Then
                Return Key
            End If
            Return pDescription
        End Get
        Set(ByVal value As String)
            pDescription = value
        End Set
    End Property

End Class
