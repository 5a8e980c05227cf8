''' <summary>
''' Strings of the find dialog, read from myFind.resx.
''' </summary>
Friend Class myFind

    ''' <summary>
    ''' Stays Nothing until the ResourceManager property is first read, which then creates and keeps
    ''' it.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The manager looks up the QuataRo.Shared.Dialogs.myFind resources in the assembly
                ' that holds this class.
                resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Shared.Dialogs.myFind", GetType(myFind).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    ''' <summary>
    ''' While Culture is Nothing, GetString looks texts up for the current UI culture.
    ''' </summary>
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property TextNotFound() As String
        Get
            Return ResourceManager.GetString("TextNotFound", Culture)
        End Get
    End Property
End Class
