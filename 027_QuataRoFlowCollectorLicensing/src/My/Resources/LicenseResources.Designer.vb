Namespace My.Resources

    ''' <summary>
    ''' Texts and images of the activation wizard.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module LicenseResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.FlowCollector.Licensing.LicenseResources", GetType(LicenseResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property DAMAGE() As String
            Get
                Return ResourceManager.GetString("DAMAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationKeyAppliedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ActivationKeyAppliedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotApplyActivationKey() As String
            Get
                Return ResourceManager.GetString("CannotApplyActivationKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FillSerialNumberToContinueActivation() As String
            Get
                Return ResourceManager.GetString("FillSerialNumberToContinueActivation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FILLOWNER() As String
            Get
                Return ResourceManager.GetString("FILLOWNER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequestSent() As String
            Get
                Return ResourceManager.GetString("ActivationRequestSent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotContactQuataRoMsg() As String
            Get
                Return ResourceManager.GetString("CannotContactQuataRoMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property REGFILTER() As String
            Get
                Return ResourceManager.GetString("REGFILTER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CANNOTSAVE() As String
            Get
                Return ResourceManager.GetString("CANNOTSAVE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotContactQuataRoLabel() As String
            Get
                Return ResourceManager.GetString("CannotContactQuataRoLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property INVALID() As String
            Get
                Return ResourceManager.GetString("INVALID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSaveActivationKeyLocation() As String
            Get
                Return ResourceManager.GetString("CannotSaveActivationKeyLocation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KEYFILTER() As String
            Get
                Return ResourceManager.GetString("KEYFILTER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property login() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("login", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property wizard_lic() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("wizard_lic", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property INFO() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("INFO", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
