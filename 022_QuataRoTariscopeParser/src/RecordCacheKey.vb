''' <summary>
''' Combines subscriber, called number and TGN text into one composite value.
''' </summary>
Public Structure RecordCacheKey
    Dim Subscriber As String
    Dim CalledNumber As String
    Dim TGN As String
End Structure
