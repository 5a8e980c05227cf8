' A Description attribute that treats its constructor argument as a resource key. On the first
' read of Description it looks up "Enum_" plus the key, stores the result and sets a flag, so
' later reads and ToString skip the lookup.
Imports System.ComponentModel

Friend NotInheritable Class LocalizedDescriptionAttribute
    Inherits DescriptionAttribute

    Public Sub New(resourceName As String)
        MyBase.New(resourceName)

    End Sub

    Private Overloads Shared Function GetStringFromResource(key As String) As String
        Return If(My.Resources.EnumsDescriptions.ResourceManager.GetString("Enum_" & key), "")
    End Function

    Private Property IsLocalized As Boolean = False

    Public Overrides Function ToString() As String
        Return Me.Description
    End Function

    Public Overrides ReadOnly Property Description() As String
        Get
            If Not Me.IsLocalized Then
                ' For key "Warning", this reads resource "Enum_Warning". A missing resource yields
                ' "", and that empty text is kept because the flag is set.
                Me.DescriptionValue = GetStringFromResource(Me.DescriptionValue)
                Me.IsLocalized = True
            End If
            Return Me.DescriptionValue
        End Get
    End Property

End Class
