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
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.DatabaseRestore.SQLRestore", GetType(SQLRestore).Assembly)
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

        Friend Shared ReadOnly Property FileProgress() As String
            Get
                Return ResourceManager.GetString("FileProgress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotLockDatabase() As String
            Get
                Return ResourceManager.GetString("CannotLockDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RestoreDatabaseFailedOnFile() As String
            Get
                Return ResourceManager.GetString("RestoreDatabaseFailedOnFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseRestoredLog() As String
            Get
                Return ResourceManager.GetString("DatabaseRestoredLog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseRestoreCompletedSuccessfully() As String
            Get
                Return ResourceManager.GetString("DatabaseRestoreCompletedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseNameMustBeNotEmpty() As String
            Get
                Return ResourceManager.GetString("DatabaseNameMustBeNotEmpty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BackupFilter() As String
            Get
                Return ResourceManager.GetString("BackupFilter", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
