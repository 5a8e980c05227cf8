' Lists the consult and transfer stages, numbered 0 to 6, plus Unknown.
Namespace CiscoIos
Public Enum TransferStatusEnum
    TransferStatusConsultStart = 0
    TransferStatusConsultRestart = 1
    TransferStatusConsultSuccess = 2
    TransferStatusConsultFailed = 3

    TransferStatusTransferInitiated = 4
    TransferStatusTransferSuccess = 5
    TransferStatusTransferFailed = 6

    ''' <summary>
    ''' Unknown falls outside 0 to 6, so the unset default is ConsultStart, not Unknown.
    ''' </summary>
    Unknown = -1
End Enum
End Namespace
