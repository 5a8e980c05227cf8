''' <summary>
''' Shows an exception to the user: the message (or the caller's text) with the exception's
''' details, and writes it to the log.
''' </summary>
Public NotInheritable Class GlobalErrorHandler

    Private Sub New()
    End Sub

    ''' <summary>The handler's signature matches UnhandledExceptionEventHandler.</summary>
    Public Shared Sub Global_ExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ShowExceptionMessage(DirectCast(e.ExceptionObject, Exception))
    End Sub

    Public Shared Sub ShowExceptionMessage(ByVal ex As Exception, Optional ByVal Message As String = Nothing)
        Global.Logger.Error(ex.ToString())
        VDialog.Show(If(Message, ex.Message) & Environment.NewLine & Environment.NewLine & ex.GetType().FullName & ": " & ex.Message,
                     Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
