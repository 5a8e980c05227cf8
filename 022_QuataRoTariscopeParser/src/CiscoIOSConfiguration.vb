''' <summary>
''' Serializable set of Boolean switches that the call-leg and record code read to change how calls
''' are built and saved.
''' </summary>
<Serializable()>
Public Class CiscoIOSConfiguration
    Property UseDnPlanes As Boolean
    Property IgnoreZone As Boolean
    Property ExtendedLog As Boolean
    Property UseCollectedCdn As Boolean
    Property IgnoreNoAnswered As Boolean
    Property NoFeatureRecords As Boolean
    Property CallingUserAsOriginator As Boolean
    Property ReverseCallDirection As Boolean
End Class
