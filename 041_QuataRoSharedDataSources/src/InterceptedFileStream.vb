' A FileStream that raises DataWrite with the caller's buffer, offset and count just before each
' synchronous Write passes those same bytes on to the file. BeginWrite, BeginRead and Read only
' forward to FileStream unchanged.
Imports System.IO

Public Class InterceptedFileStream
    Inherits FileStream

    Public Sub New(ByVal FileName As String, ByVal mode As FileMode)
        MyBase.New(FileName, mode)
    End Sub

    ''' <summary>
    ''' Handlers get the caller's whole array, so only indices offset through offset+count-1 are the
    ''' written bytes; for example, offset 4 with count 10 covers indices 4 to 13.
    ''' </summary>
    Public Event DataWrite(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer)

    Public Overrides Function BeginWrite(ByVal array() As Byte, ByVal offset As Integer, ByVal numBytes As Integer, ByVal userCallback As System.AsyncCallback, ByVal stateObject As Object) As System.IAsyncResult
        Return MyBase.BeginWrite(array, offset, numBytes, userCallback, stateObject)
    End Function
    Public Overrides Function BeginRead(ByVal array() As Byte, ByVal offset As Integer, ByVal numBytes As Integer, ByVal userCallback As System.AsyncCallback, ByVal stateObject As Object) As System.IAsyncResult

        Return MyBase.BeginRead(array, offset, numBytes, userCallback, stateObject)
    End Function

    Public Overrides Sub Write(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer)

        ' Raised before the base write, so an exception thrown by a handler stops the bytes from
        ' reaching the file.
        RaiseEvent DataWrite(array, offset, count)
        MyBase.Write(array, offset, count)
    End Sub

    Public Overrides Function Read(ByVal array() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        Return MyBase.Read(array, offset, count)
    End Function

End Class
