''' <summary>
''' Separates CDR and CMR header rows from their data rows, plus an Unknown value.
''' </summary>
Friend Enum CucmRecordType
    Unknown = 0
    CdrHeader = 1
    CdrRecord = 2
    CmrHeader = 3
    CmrRecord = 4
End Enum
