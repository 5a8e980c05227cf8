' Describes a database user with a login, display name, SID, numeric id, password field, roles,
' and the PBX and department ids the user may access. Summary properties turn the lists into
' display text, where an id of -1 in a list is shown as the All resource string. Copy builds a new
' object and passes each list through DeepClone. The constructor sets all three lists, so they
' start empty instead of Nothing.
Imports QuataRo.Shared.Extensions

<Serializable>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class DatabaseUser
    Private _Login As String
    Private _Username As String
    Private _SID As String
    Private _UserID As Integer
    Public Property Login() As String
        Get
            Return Me._Login
        End Get
        Set(ByVal value As String)
            Me._Login = value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return Me._Username
        End Get
        Set(ByVal value As String)
            Me._Username = value
        End Set
    End Property
    Public Property SID() As String
        Get
            Return Me._SID
        End Get
        Set(ByVal value As String)
            Me._SID = value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            Return Me._UserID
        End Get
        Set(ByVal value As Integer)
            Me._UserID = value
        End Set
    End Property
    Public ReadOnly Property RolesList() As String
        Get
            ' Joins localized role names with ", ", e.g. two roles give "A, B" and no roles give
            ' an empty string.
            Return String.Join(", ", Roles.Select(Function(x) x.LocalizedName).ToArray)
        End Get
    End Property
    Public ReadOnly Property PBXsList As String
        Get
            ' Shows All when -1 is present, otherwise the count, e.g. {3, 7} gives "2".
            Return If(PBXs.Contains(-1), My.Resources.ModelInfo.All, PBXs.Count.ToString)
        End Get
    End Property
    Public ReadOnly Property DepartmentsList As String
        Get
            ' Departments are not counted; any list without -1, even an empty one, shows
            ' Restricted.
            Return If(Departments.Contains(-1), My.Resources.ModelInfo.All, My.Resources.ModelInfo.Restricted)
        End Get
    End Property
    Public Property Departments As List(Of Integer)
    Public Property Roles As List(Of UserRole)
    Public Property PBXs As List(Of Integer)
    ''' <summary>
    ''' Password is not copied, so the copy's Password is Nothing.
    ''' </summary>
    Public Function Copy() As DatabaseUser
        Return New DatabaseUser() With {
            .Login = Me.Login,
            .Username = Me.Username,
            .SID = Me.SID,
            .UserID = Me.UserID,
            .Roles = Me.Roles.DeepClone,
            .PBXs = Me.PBXs.DeepClone,
            .Departments = Me.Departments.DeepClone
        }
    End Function
    Public Overrides Function ToString() As String
        Return Me.Username
    End Function
    Public Sub New()
        Me.Departments = New List(Of Integer)
        Roles = New List(Of UserRole)
        Me.PBXs = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' A public field, not a property; neither the constructor nor Copy sets it.
    ''' </summary>
    Public Password As String
End Class
