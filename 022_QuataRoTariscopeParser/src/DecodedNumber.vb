' Splits a raw caller or callee string into Name, Number and Gateway. DecodePhoneNumber removes
' one outer pair of quotes, then sends the text to the PBX, SIP or FXO parser by type. An unknown
' type gives an object whose three fields are all Nothing. Option Compare Text makes the Select
' Case match case-insensitive, so "sip" picks the SIP parser.
Option Compare Text

''' <summary>
''' Represents outgoing telephone number separated in Name field (if there was any present) and Number field
''' </summary>
Public Class DecodedNumber
    ''' <summary>
    ''' Returns a new instance of DecodedNumber.
    ''' </summary>
    ''' <param name="Type">Type of PBX.</param>
    ''' <param name="Number">Number to decode.</param>
    ''' <returns>DecodedNumber object.</returns>
    Public Shared Function DecodePhoneNumber(ByVal Type As String, ByVal Number As String) As DecodedNumber
        ' Only text quoted at both ends is unwrapped, and doubled quotes inside become single
        ' ones, e.g. """Bob"" 123" becomes "Bob" 123. Text like "Bob" 123 ends in a digit, so it
        ' passes unchanged and the quoted-name branches below handle it.
        If (Number.StartsWith("""") AndAlso Number.EndsWith("""")) Then Number = Number.Substring(1, Number.Length - 2).Replace("""""", """")
        Select Case Type
            Case "PBX"
                Return DecodePhoneNumberPBX(Number)
            Case "SIP"
                Return DecodePhoneNumberSIP(Number)
            Case "FXO"
                Return DecodePhoneNumberFXO(Number)
            Case Else
                Return New DecodedNumber
        End Select
    End Function

    Friend Shared Function DecodePhoneNumberPBX(ByVal Number As String) As DecodedNumber
        Dim value As New DecodedNumber
        If Number.StartsWith("""") Then
            ' The number is everything after the last space, e.g. "Bob Smith" 123 gives "123". The
            ' space comes with the substring and is trimmed away.
            value.Number = Number.Substring(Number.LastIndexOf(" ", StringComparison.Ordinal)).Trim
            value.Name = Number.SubstringFrom("""").SubstringUntil("""").Trim
        Else
            ' Unquoted input sets only Number, so Name and Gateway stay Nothing.
            value.Number = Number.Trim
        End If

        Return value
    End Function

    Friend Shared Function DecodePhoneNumberSIP(ByVal Number As String) As DecodedNumber
        Dim value As New DecodedNumber
        If Number.StartsWith("""") Then
            value.Name = Number.SubstringFrom("""").SubstringUntil("""").Trim
            value.Number = Number.SubstringFrom("<").SubstringUntil("@").SubstringUntil(">")
            value.Gateway = Number.SubstringFrom("<").SubstringFrom("@").SubstringUntil(">")
        Else
            value.Number = Number.SubstringUntil("@")
            value.Gateway = Number.SubstringFrom("@")
        End If

        Return value
    End Function

    Friend Shared Function DecodePhoneNumberFXO(ByVal Number As String) As DecodedNumber
        Dim value As New DecodedNumber
        value.Gateway = Number.SubstringUntil("-").Trim
        ' Number is reassigned here, so the quote test and the cuts below work on this shortened
        ' text, not on the input with its gateway prefix.
        Number = Number.SubstringFrom("-").Trim
        If Number.StartsWith("""") Then
            value.Name = Number.SubstringFrom("""").SubstringUntil("""").Trim
            value.Number = Number.SubstringFrom("<").SubstringUntil(">")
        Else
            value.Number = Number
        End If

        Return value
    End Function

    Public Name As String
    Public Number As String
    Public Gateway As String
End Class
