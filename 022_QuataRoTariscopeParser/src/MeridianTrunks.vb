''' <summary>
''' Meridian writes a trunk as "T" with a three-digit route and the member number ("T001002");
''' Tariscope keeps trunks as route/trunk legs ("L001002"). Anything else stays as written, so a
''' converted value converts to itself.
''' </summary>
Friend Class MeridianTrunks
    Public Shared Function ToTariscopeTrunk(party As String) As String
        If party Is Nothing OrElse party.Length < 5 OrElse Not party.StartsWith("T") Then Return party
        Dim route As String = party.Substring(1, 3)
        Dim member As String = party.Substring(4)
        If Not route.All(AddressOf Char.IsDigit) OrElse Not member.All(AddressOf Char.IsDigit) Then Return party
        Return ParserCommon.FormatTrunkLeg(route, member)
    End Function
End Class
