Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the strings of ObserverProfile.resx.
    '''</summary>
    Friend Module ObserverProfile

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.Common.ObserverProfile", GetType(ObserverProfile).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CannotDeleteProfile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteProfile2() As String
            Get
                Return ResourceManager.GetString("CannotDeleteProfile2", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
