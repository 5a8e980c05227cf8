Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the strings of EnumsDescriptions.resx.
    '''</summary>
    Friend Module EnumsDescriptions

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.Common.EnumsDescriptions", GetType(EnumsDescriptions).Assembly)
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

    End Module
End Namespace
