''' <summary>
''' The fields of one Meridian CDR record (up to four rows) as read, before they become a
''' CallItem; the raw values are also stored in the details table.
''' </summary>
Friend Class MeridianCallItem
    Public RecType As String = String.Empty
    Public RecNum As Integer
    Public Customer As Integer
    Public Originator As String = String.Empty
    Public Terminator As String = String.Empty
    Public RealOriginator As String = String.Empty
    Public RealTerminator As String = String.Empty
    Public OrigAuxID As String = String.Empty
    Public TermAuxID As String = String.Empty
    Public RecDateTime As Date
    Public Duration As Integer
    Public RealDuration As Integer
    Public Hour100 As Integer
    Public DigitType As String = String.Empty
    Public Dialnumber As String = String.Empty
    Public CLID As String = String.Empty
    Public DNIS As String = String.Empty
    Public ChgInfo As Integer
    Public CallChg As Integer
    Public Fgdani1 As Integer
    Public Fgdani2 As Integer
    Public Fgdani3 As Integer
    Public Fgdani4 As Integer
    Public Origteno As Integer
    Public Terteno As Integer
    Public TTA As String = String.Empty
    Public RealTTA As String = String.Empty
    Public Redir As String = String.Empty
    Public TWT As String = String.Empty
    Public BLID As String = String.Empty
    Public M911 As String = String.Empty
    Public InPack As Long
    Public OutPack As Long
End Class
