''' <summary>
''' Pairs an abonent Id with an IsNew flag and has no behaviour of its own.
''' </summary>
Public Class FindedAbonent
    Property Id As Integer
    Property IsNew As Boolean
End Class
