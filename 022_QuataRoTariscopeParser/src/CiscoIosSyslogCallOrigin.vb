''' <summary>
''' Marks a call leg as originating or terminating, with Unknown as zero.
''' </summary>
Friend Enum CiscoIosSyslogCallOrigin
    Unknown = 0
    OriginatingLeg = 2
    TerminatingLeg = 1
End Enum
