''' <summary>
''' Carries synchronization progress: a progress value, the current item and the total item count,
''' plus a Message that neither constructor sets.
''' </summary>
Public Class SyncronizationProgressEventArgs
    Inherits EventArgs
    Public ProgressValue As Integer
    Public CurrentItem As String
    Public Message As String
    Public TotalItems As Integer
    Sub New()

    End Sub
    Sub New(progressValue As Integer, currentItem As String, totalItems As Integer)
        Me.ProgressValue = progressValue
        Me.CurrentItem = currentItem
        Me.TotalItems = totalItems
    End Sub
End Class
