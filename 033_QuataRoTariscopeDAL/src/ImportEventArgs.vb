''' <summary>
''' Event data that ProvidersManager.Import raises: the stage reached, or the exception that ended the import.
''' </summary>
Public Class ImportStatusEventArgs
    Inherits EventArgs

    Public ReadOnly Property Status As ImportStatus

    Public Sub New(Status As ImportStatus)
        Me.Status = Status
    End Sub
End Class

Public Class ImportErrorEventArgs
    Inherits EventArgs

    Public ReadOnly Property Exception As Exception

    Public Sub New(ex As Exception)
        Exception = ex
    End Sub
End Class
