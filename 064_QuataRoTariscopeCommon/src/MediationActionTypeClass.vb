''' <summary>
''' Wraps a MediationActionType value so it can be listed and shown by its localized name, and maps
''' it to the matching action list in an ObserverConfiguration. AvailableActions holds one wrapper
''' per listed type, ActionFromConfiguration picks the configuration list for the wrapper's type,
''' and ToString supplies display text.
''' </summary>
Public Class MediationActionTypeClass
    ''' <summary>
    ''' ReadOnly only stops the field being reassigned: the list itself can still be changed, and
    ''' its order is the order consumers see.
    ''' </summary>
    Public Shared ReadOnly AvailableActions As New List(Of MediationActionTypeClass) From {
        New MediationActionTypeClass(MediationActionType.ConnectDataSource),
        New MediationActionTypeClass(MediationActionType.DisconnectDataSource),
        New MediationActionTypeClass(MediationActionType.SubscriberCosChanged),
        New MediationActionTypeClass(MediationActionType.DepartmentCosChanged),
        New MediationActionTypeClass(MediationActionType.PeriodicAction),
        New MediationActionTypeClass(MediationActionType.NewCall),
        New MediationActionTypeClass(MediationActionType.DatabaseUnavailable)
    }

    Sub New(type As MediationActionType)
        Me.type = type
    End Sub

    Public Function ActionFromConfiguration(conf As ObserverConfiguration) As List(Of MediationAction)
        Select Case type
            Case MediationActionType.ConnectDataSource
                Return conf.OpenPortAction
            Case MediationActionType.DisconnectDataSource
                Return conf.ClosePortAction
            Case MediationActionType.SubscriberCosChanged
                Return conf.SetSubscriberCosAction
            Case MediationActionType.DepartmentCosChanged
                Return conf.DepartmentRestrictionChangedAction
            Case MediationActionType.NewCall
                Return conf.NewCallAction
            Case MediationActionType.PeriodicAction
                Return conf.PeriodicAction
            Case MediationActionType.DatabaseUnavailable
                Return conf.DatabaseUnavailableAction
            ' Any type without a case gets Nothing, and conf is not read.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Public and writable, so changing it changes both the action list chosen and the displayed
    ''' name.
    ''' </summary>
    Public type As MediationActionType

    Public Overrides Function ToString() As String
        Return EnumLocalizer.EnumDataSource(Of MediationActionType).Localize(type)
    End Function
End Class
