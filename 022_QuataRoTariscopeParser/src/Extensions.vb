' Reproduces classic VB text helpers on top of .NET string, number and date parsing. Val reads a
' number from text, from any object or from a digit character. InStr and InStrRev turn zero-based
' IndexOf results into one-based positions, with 0 meaning not found, and Mid takes a one-based
' start. TimeValue turns unparseable input into DateTime's default value. DeepClone copies an
' object through XmlSerializer. Only Val(String), TimeValue and DeepClone are extension methods.
Imports System.Globalization

Public Module Extensions
    <Runtime.CompilerServices.Extension>
    Public Function Val(ByVal expression As String) As Double
        Dim result As String = String.Empty
        ' Keeps digits and the first dot, skips spaces, and stops at any other character. For
        ' example, " 12 3.4.5" collects "123.4" and stops at the second dot, giving 123.4. "-5"
        ' stops at once on "-" and gives 0.
        For Each character As Char In expression
            If Char.IsNumber(character) OrElse (character.Equals("."c) AndAlso result.Count(Function(x) x.Equals("."c)) = 0) Then
                result &= CStr(character)
            ElseIf Not character.Equals(" "c) Then
                Return If(String.IsNullOrEmpty(result) OrElse result = ".", 0, Convert.ToDouble(result, CultureInfo.InvariantCulture))
            End If
        Next
        Return If(String.IsNullOrEmpty(result) OrElse result = ".", 0, Convert.ToDouble(result, CultureInfo.InvariantCulture))
    End Function

    Public Function Val(ByVal expression As Object) As Double
        If expression Is Nothing Then
            Return 0
        End If

        Dim number As Double
        ' Tried in this order: an invariant-culture number with thousands separators ("1,234.5"
        ' gives 1234.5), then a Boolean (True gives -1), then a current-culture date (gives its
        ' day of month). Anything else gives 0.
        If Double.TryParse(expression.ToString(), NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, number) Then
            Return number
        End If

        Dim flag As Boolean
        If Boolean.TryParse(expression.ToString(), flag) Then
            Return If(flag, -1, 0)
        End If

        Dim dateValue As DateTime
        If DateTime.TryParse(expression.ToString(), dateValue) Then
            Return dateValue.Day
        End If

        Return 0
    End Function

    Public Function Val(ByVal expression As Char) As Integer
        Dim number As Integer
        If Integer.TryParse(expression.ToString(), number) Then
            Return number
        End If
        Return 0
    End Function

    Public Function InStr(ByVal str1 As String, ByVal str2 As String) As Integer
        Dim index As Integer = str1.IndexOf(str2)
        If index = -1 Then
            Return 0
        End If
        Return index + 1
    End Function

    ''' <summary>
    ''' Here start is a zero-based offset, and the result is mapped back to a one-based position in
    ''' the whole string. For example, "abcabc", start 2, "a" searches "cabc", finds index 1 and
    ''' returns 1+1+2=4.
    ''' </summary>
    Public Function InStr(ByVal start As Integer, ByVal str1 As String, ByVal str2 As String) As Integer
        Dim index As Integer = str1.Substring(start).IndexOf(str2)
        If index = -1 Then
            Return 0
        End If
        Return index + 1 + start
    End Function

    Public Function InStrRev(ByVal str1 As String, ByVal str2 As String) As Integer
        Dim index As Integer = str1.LastIndexOf(str2)
        If index = -1 Then
            Return 0
        End If
        Return index + 1
    End Function

    ''' <summary>
    ''' Here start is one-based, and the search runs backward from start-1. For example, "abcabc",
    ''' "a", 3 returns 1.
    ''' </summary>
    Public Function InStrRev(ByVal str1 As String, ByVal str2 As String, ByVal start As Integer) As Integer
        Dim index As Integer = str1.LastIndexOf(str2, start - 1)
        If index = -1 Then
            Return 0
        End If
        Return index + 1
    End Function

    ''' <summary>
    ''' A start beyond the length plus one makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function Mid(ByVal str1 As String, ByVal start As Integer) As String
        Return str1.Substring(start - 1)
    End Function

    Public Function Mid(ByVal str1 As String, ByVal start As Integer, ByVal lenght As Integer) As String
        Return str1.Substring(start - 1, lenght)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function TimeValue(ByVal obj As Object) As DateTime
        Dim result As DateTime = Nothing
        Dim parsed As DateTime
        ' Passing Nothing as the provider parses with the current culture.
        If DateTime.TryParse(obj.ToString(), Nothing, DateTimeStyles.None, parsed) Then
            result = parsed
        End If
        Return result
    End Function

    ''' <summary>
    ''' A copy of original that shares no object with it, made by an XML round trip of its public
    ''' fields and properties.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function DeepClone(Of T)(ByVal original As T) As T
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T))
        Using stream As New IO.MemoryStream()
            serializer.Serialize(stream, original)
            ' Rewinding is required; otherwise Deserialize would read from the end of the
            ' just-written stream.
            stream.Position = 0
            Return CType(serializer.Deserialize(stream), T)
        End Using
    End Function
End Module
