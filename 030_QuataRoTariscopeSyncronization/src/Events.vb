''' <summary>
''' Defines the keys and event-argument classes used by the import's Status and Complete events.
''' Each carries statistics as a dictionary keyed by ImportStatusType, with boxed values such as
''' counts, the filename or an exception.
''' </summary>
Public Enum ImportStatusType
    None = 0
    AllCount = 1
    AddedRates = 100
    ElementsAdded = 101
    ElementsUpdated = 102
    AddedExtensions = 103
    AddedAuxIDs = 104
    Filename = 1000
    [Error] = 2000
    Exception = 2001
End Enum

Public Class ImportStatusEventArgs : Inherits EventArgs
    Public Property Message As String
    Public Property StatisticInfo As Dictionary (Of ImportStatusType, Object)
    Public Sub New (Message As String, Optional ByVal StatisticInfo As Dictionary (Of ImportStatusType, Object) = Nothing)
        Me.StatisticInfo = StatisticInfo
        Me.Message = Message
    End Sub
End Class

Public Class ImportCompleteEventArgs : Inherits EventArgs
    Public Property IsSuccess As Boolean
    Public Property Message As String
    Public Property StatisticInfo As Dictionary (Of ImportStatusType, Object)
    ''' <summary>
    ''' Message is not set here and stays Nothing unless assigned later.
    ''' </summary>
    Public Sub New (ByVal IsSuccess As Boolean, Optional ByVal StatisticInfo As Dictionary (Of ImportStatusType, Object) = Nothing)
        Me.IsSuccess = IsSuccess
        Me.StatisticInfo = StatisticInfo
    End Sub
End Class
