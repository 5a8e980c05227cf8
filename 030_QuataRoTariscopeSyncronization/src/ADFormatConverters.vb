''' <summary>
''' Converts Active Directory large-integer values, read late-bound through their HighPart and
''' LowPart members, into a DateTime or an Int64. Both shared functions combine the halves as
''' HighPart times 2^32 plus LowPart read as unsigned.
''' </summary>
Friend Class ADFormatConverters
    Public Shared Function Int8Date(ByVal objDate As Object) As Date
        Dim lngDateHigh, lngDateLow As Integer
        lngDateHigh = objDate.HighPart
        lngDateLow = objDate.LowPart
        ' Zero in both halves maps to the far-future date 3000-01-01 instead of the 1601 file-time
        ' epoch.
        If lngDateHigh = 0 And lngDateLow = 0 Then
            Return New DateTime(3000, 1, 1)
        Else
            Dim lowValue As Decimal = lngDateLow
            If lngDateLow < 0 Then lowValue += CDec(2 ^ 32)
            Return Date.FromFileTime( _
            (CDec(lngDateHigh) * CDec(2 ^ 32)) + lowValue)
        End If

    End Function

    Public Shared Function GetInt64FromLargeInteger(ByVal LongInt As Object) As Int64
        Dim bytes(7) As Byte
        Dim HighPart As Integer = LongInt.LowPart
        Dim LowPart As Integer = LongInt.HighPart
        BitConverter.GetBytes(HighPart).CopyTo(bytes, 0)
        BitConverter.GetBytes(LowPart).CopyTo(bytes, 4)
        Return BitConverter.ToInt64(bytes, 0)
    End Function

    Private Function IPv4ToString(ByVal ip As UInt32) As String
        Return (New System.Net.IPAddress(CType(ip, Int64))).ToString()
    End Function
End Class
