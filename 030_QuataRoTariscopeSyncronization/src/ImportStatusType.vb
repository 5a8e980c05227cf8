''' <summary>
''' Seven status codes with explicit values 0 to 6, so each keeps its number if members are
''' reordered.
''' </summary>
Public Enum ImportStatusType
    ElementsAdded = 0
    ElementsUpdated = 1
    Filename = 2
    Exception = 3
    AddedExtensions = 4
    AddedAuxIDs = 5
    AddedRates = 6
End Enum
