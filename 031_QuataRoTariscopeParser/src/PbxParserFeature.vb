''' <summary>
''' This enum has no Flags attribute, so GetFlags, SetFlags, ClearFlags and CombineFlags throw
''' ArgumentException for it.
''' </summary>
Public Enum PbxParserFeature As Integer
    SubscriberAuxilaryId = 0
    abpsDisconnection = 1
    Transfers = 2
    DialogSetup = 3
    DialogCallDetails = 4
    RealtimeEvents = 5
    NoYear = 20
    RequireNumberingPlan = 200
    CustomFormat = 201
    Routes = 205
    Gateways = 206
    BinaryCdr = 209
End Enum
