''' <summary>
''' Returns a record's complex content as values keyed by FieldType.
''' </summary>
Public Interface ISiComplexFields
    Function GetFields() As Dictionary(Of FieldType, Object)
End Interface
