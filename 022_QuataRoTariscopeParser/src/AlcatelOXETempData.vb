''' <summary>
''' Plain mutable record of one call's start, called number and duration in seconds.
''' </summary>
Public Class AlcatelOXETempData

    Public ID As Long

    Public StartDateTime As DateTime

    Public CalledNumber As String

    Public AddedDate As DateTime

    Public CallDurationSeconds As Integer

End Class
