''' <summary>
''' A file seen in the SFTP server folder and the size already passed on, so that only content
''' added later is read.
''' </summary>
<Serializable>
Public Class SFtpServerFileDescription
    Public Property Path As String
    Public Property Size As Long
End Class
