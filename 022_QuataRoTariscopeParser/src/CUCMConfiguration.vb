''' <summary>
''' Settings of the CUCM parser, stored as XML with the equipment.
''' </summary>
<Serializable()>
Public Class CUCMConfiguration
    Property UseDNPlanes As Boolean
    Property DNPlanesForCallType As Boolean
    Property EnablePartitions As Boolean
    Property EnableOutpulsedAsDialed As Boolean
    Property ExtendedLog As Boolean
    Property IgnoreNoAnswered As Boolean
    Property SplitLastTransferRecord As Boolean
    ''' <summary>
    ''' Dialled numbers starting with this prefix carry it as the authorization code.
    ''' </summary>
    Property PrefixAsAuthCode As String = String.Empty
End Class
