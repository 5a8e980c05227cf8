Imports System.Globalization
Imports System.Resources

Namespace My.Resources

    ''' <summary>
    ''' Texts for service states and service actions, read from ServiceControl.resx.
    ''' </summary>
    Public Module ServiceControl

        Private resourceMan As ResourceManager
        Private resourceCulture As CultureInfo

        Public ReadOnly Property ResourceManager As ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New ResourceManager("QuataRo.Shared.Components.ServiceControl", GetType(ServiceControl).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Property Culture As CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public ReadOnly Property ServiceInstall As String
            Get
                Return ResourceManager.GetString("ServiceInstall", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ServiceUninstall As String
            Get
                Return ResourceManager.GetString("ServiceUninstall", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ServiceStart As String
            Get
                Return ResourceManager.GetString("ServiceStart", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ServiceStop As String
            Get
                Return ResourceManager.GetString("ServiceStop", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateContinuePending As String
            Get
                Return ResourceManager.GetString("StateContinuePending", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateNotInstalled As String
            Get
                Return ResourceManager.GetString("StateNotInstalled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StatePausePending As String
            Get
                Return ResourceManager.GetString("StatePausePending", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StatePaused As String
            Get
                Return ResourceManager.GetString("StatePaused", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateRunning As String
            Get
                Return ResourceManager.GetString("StateRunning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateStartPending As String
            Get
                Return ResourceManager.GetString("StateStartPending", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateStopPending As String
            Get
                Return ResourceManager.GetString("StateStopPending", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StateStopped As String
            Get
                Return ResourceManager.GetString("StateStopped", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
