''' <summary>
''' One "%VOIPAAA-5-VOIP_FEAT_HISTORY:" syslog row. Its FEAT_VSA list holds name:value pairs:
''' fn is the feature (TWC, BXFER, CFA, ...) and fcid the connection id of the call it belongs to.
''' </summary>
Friend Class CiscoIosSyslogFeature
    Public ReadOnly FeatureData As String
    Public ReadOnly FcId As String = String.Empty
    Public ReadOnly FeatureType As String = String.Empty
    Public ReadOnly Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(row As String)
        FeatureData = row
        Dim text As String = row.SubstringFrom("FEAT_VSA=")
        For Each pair As String In text.Split(","c)
            Dim colon As Integer = pair.IndexOf(":"c)
            If colon > 0 Then Values(pair.Substring(0, colon).Trim()) = pair.Substring(colon + 1).Trim()
        Next
        Values.TryGetValue("fcid", FcId)
        Values.TryGetValue("fn", FeatureType)
    End Sub
End Class
