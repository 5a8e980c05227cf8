''' <summary>
''' Turns a CDR timestamp string into a Date, optionally shifting UTC values to local time. A
''' leading non-digit character is dropped, and the text is split on single spaces: word 0 is the
''' time, word 1 the zone, and words 3, 4 and 5 are month, day and year. Any failure is logged and
''' rethrown.
''' </summary>
Class CiscoIosGeneric
    Public Shared Function ConvertDateTime(ByVal NTPDateTime As String, Optional ByVal CorrectZone As Boolean = True) As Date
        Try
            If String.IsNullOrEmpty(NTPDateTime) Then Return Date.MinValue
            ' For example, "*10:15:30.123 UTC Mon Mar 1 2021" loses its "*", so the first eight
            ' characters are "10:15:30".
            If Not NTPDateTime.Substring(0, 1).IsNumeric Then NTPDateTime = NTPDateTime.Substring(1)
            Dim DateWords As String() = NTPDateTime.Split(" ")
            Dim Q As Integer
            ' An unrecognised month abbreviation leaves Q at 0, so the Date constructor below
            ' throws.
            Select Case DateWords(3)
                Case "Jan"
                    Q = 1
                Case "Feb"
                    Q = 2
                Case "Mar"
                    Q = 3
                Case "Apr"
                    Q = 4
                Case "May"
                    Q = 5
                Case "Jun"
                    Q = 6
                Case "Jul"
                    Q = 7
                Case "Aug"
                    Q = 8
                Case "Sep"
                    Q = 9
                Case "Oct"
                    Q = 10
                Case "Nov"
                    Q = 11
                Case "Dec"
                    Q = 12
            End Select


            ' The example gives 2021-03-01 10:15:30; fractional seconds beyond the first eight
            ' characters are dropped.
            Dim Retval As Date = New Date(DateWords(5), Q, DateWords(4)).Add(TimeSpan.Parse(NTPDateTime.Substring(0, 8)))
            ' Only the exact zone word "UTC" is converted, and only when CorrectZone is True;
            ' other zones are returned unchanged.
            If DateWords(1) = "UTC" Then
                If (CorrectZone) Then Retval = ParserCommon.ConvertUTCToLocalTime(Retval)
            End If

            Return Retval
        Catch
            Logger.Error("Error parsing NTPDateTime=" & NTPDateTime)
            Throw
        End Try
    End Function

End Class
