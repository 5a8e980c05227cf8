Namespace DAL

    ''' <summary>
    ''' Helpers for command parameters.
    ''' </summary>
    Public NotInheritable Class DALHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Gives DBNull for Nothing (and for a nullable without a value), so the value can be
        ''' assigned to a parameter; any other value is returned unchanged.
        ''' </summary>
        Public Shared Function ValidateParameter(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            Return value
        End Function

    End Class

End Namespace
