Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to SQLRestore.resx.
    '''</summary>
    Friend Class SQLRestore

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.AttachDatabase.SQLRestore", GetType(SQLRestore).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property InstallingDatabase() As String
            Get
                Return ResourceManager.GetString("InstallingDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DbAlreadyExistMsg() As String
            Get
                Return ResourceManager.GetString("DbAlreadyExistMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RestoreDatabaseFailedOnFile() As String
            Get
                Return ResourceManager.GetString("RestoreDatabaseFailedOnFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseRestoreCompletedSuccessfully() As String
            Get
                Return ResourceManager.GetString("DatabaseRestoreCompletedSuccessfully", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
