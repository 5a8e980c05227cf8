''' <summary>
''' The handler's signature matches UnhandledExceptionEventHandler.
''' </summary>
Public Class GlobalErrorHandler
    ''' <summary>
    ''' Handles uncatched exceptions.
    ''' </summary>
    ''' <param name="sender">Sender object.</param>
    ''' <param name="e">Unhandled exception event args.</param>
    Public Shared Sub Global_ExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' DirectCast throws when ExceptionObject is not an Exception.
        ShowExceptionMessage(DirectCast(e.ExceptionObject, Exception))
    End Sub

    ''' <param name="ex">Exception object.</param>
    ''' <param name="Message">Optional message.</param>
    Public Shared Sub ShowExceptionMessage(ByVal ex As Exception, Optional Message As String = Nothing)
    End Sub
End Class
