Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class SQLRestore

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Tariscope.DatabaseMove.SQLRestore", GetType(SQLRestore).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AttachingDatabase() As String
            Get
                Return ResourceManager.GetString("AttachingDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotDetachDatabase() As String
            Get
                Return ResourceManager.GetString("CannotDetachDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotLockDatabase() As String
            Get
                Return ResourceManager.GetString("CannotLockDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseNameMustBeNotEmpty() As String
            Get
                Return ResourceManager.GetString("DatabaseNameMustBeNotEmpty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabasePathMustExist() As String
            Get
                Return ResourceManager.GetString("DatabasePathMustExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseRestoreCompletedSuccessfully() As String
            Get
                Return ResourceManager.GetString("DatabaseRestoreCompletedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DetachingDatabase() As String
            Get
                Return ResourceManager.GetString("DetachingDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnumeratingDatabaseFiles() As String
            Get
                Return ResourceManager.GetString("EnumeratingDatabaseFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileProgress() As String
            Get
                Return ResourceManager.GetString("FileProgress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MovingFile() As String
            Get
                Return ResourceManager.GetString("MovingFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RestoreDatabaseFailedOnFile() As String
            Get
                Return ResourceManager.GetString("RestoreDatabaseFailedOnFile", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
