Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''  The default record layouts (FileFormat XML) of the custom-format parsers.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.Parser.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property alcatel_office_default_format() As String
            Get
                Return ResourceManager.GetString("alcatel_office_default_format", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property avaya_definity_default_format() As String
            Get
                Return ResourceManager.GetString("avaya_definity_default_format", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property hipath4000_default_format() As Byte()
            Get
                Return CType(ResourceManager.GetObject("hipath4000_default_format", resourceCulture), Byte())
            End Get
        End Property
    End Module
End Namespace
