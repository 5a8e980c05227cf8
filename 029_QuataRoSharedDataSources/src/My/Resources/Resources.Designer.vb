Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QuataRo.Shared.DataSources.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property FolderFile() As String
            Get
                Return ResourceManager.GetString("FolderFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FTPClient() As String
            Get
                Return ResourceManager.GetString("FTPClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FTPServer() As String
            Get
                Return ResourceManager.GetString("FTPServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsSqlDatabase() As String
            Get
                Return ResourceManager.GetString("MsSqlDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MySqlDatabase() As String
            Get
                Return ResourceManager.GetString("MySqlDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RloginClient() As String
            Get
                Return ResourceManager.GetString("RloginClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SerialPort() As String
            Get
                Return ResourceManager.GetString("SerialPort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SftpClient() As String
            Get
                Return ResourceManager.GetString("SftpClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SftpServer() As String
            Get
                Return ResourceManager.GetString("SftpServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SSHClient() As String
            Get
                Return ResourceManager.GetString("SSHClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TCPClient() As String
            Get
                Return ResourceManager.GetString("TCPClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TCPIPServer() As String
            Get
                Return ResourceManager.GetString("TCPIPServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UDPServer() As String
            Get
                Return ResourceManager.GetString("UDPServer", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
