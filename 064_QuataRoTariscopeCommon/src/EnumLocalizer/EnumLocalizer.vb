Imports System.ComponentModel

Namespace Global.EnumLocalizer

    ''' <summary>
    ''' Shows an enum value as the localized description of its member (see
    ''' LocalizedDescriptionAttribute); a member without one is shown by its name.
    ''' </summary>
    Public Class EnumTypeConverter
        Inherits QuataRo.Shared.Components.Enums.EnumTypeConverter

        Public Sub New(type As Type)
            MyBase.New(type)
        End Sub

    End Class

    ''' <summary>
    ''' Localized texts of the values of the enum T.
    ''' </summary>
    Public Class EnumDataSource(Of T As Structure)

        Public Shared Function Localize(value As T) As String
            Return New EnumTypeConverter(GetType(T)).ConvertToString(value)
        End Function

    End Class

End Namespace
