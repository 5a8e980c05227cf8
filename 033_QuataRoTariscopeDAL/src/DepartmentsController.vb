' A department-specific entity controller that passes its entity name and connection straight to
' EntityController.
Imports Microsoft.Data.SqlClient

Public Class DepartmentsController
    Inherits EntityController(Of Department)

    Public Sub New(ByVal EntityName As String, ByVal cn As SqlConnection)
        MyBase.New(EntityName, cn)
    End Sub

End Class
