Imports System.Reflection

<Obfuscation(Exclude:=True)>
Public Class UserRole
    Public Const PublicRole As String = "public"
    Public Const DbOwner As String = "db_owner"

    Private _IsChanged As Boolean
    ''' <summary>
    ''' Only callers set this flag. Nothing in this class reads or sets it, so assigning Name does
    ''' not mark the role as changed.
    ''' </summary>
    Public Property IsChanged() As Boolean
        Get
            Return _IsChanged
        End Get
        Set(ByVal Value As Boolean)
            _IsChanged = Value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Stores the raw role name that LocalizedName checks against its cases.
            _Name = Value
        End Set
    End Property


    ''' <summary>
    ''' The known ts_ roles and db_owner map to localized captions. Any other name, including
    ''' "public", is shown as it is.
    ''' </summary>
    Public ReadOnly Property LocalizedName As String
        Get
            ' A name that equals none of these strings falls to Case Else. A Nothing name matches
            ' no case and comes back as Nothing.
            Select Case Name
                Case "ts_views_reports"
                    Return My.Resources.ModelInfo.RoleViewCallsReportsAndConfiguration
                Case "ts_deny_delete"
                    Return My.Resources.ModelInfo.RoleDenyAnyDataRemoval
                Case "ts_calls_parse"
                    Return My.Resources.ModelInfo.RoleParseAndRechargeCalls
                Case "ts_full_access"
                    Return My.Resources.ModelInfo.RoleFullAccess
                Case "ts_subscriber_edit"
                    Return My.Resources.ModelInfo.RoleViewAndEditSubscribers
                Case "ts_accounts_edit"
                    Return My.Resources.ModelInfo.RoleViewAndEditSubscribersAccounts
                ' Matches on the DbOwner constant, so this caption follows whatever string that
                ' constant holds.
                Case DbOwner
                    Return My.Resources.ModelInfo.RoleDatabaseOwner
                Case Else
                    Return Name
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the localized name, so lists of roles display their captions.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return LocalizedName
    End Function
    Public Sub New(Name As String)
        ' Assigns through the property. IsChanged stays False for a newly built role.
        Me.Name = Name
    End Sub
End Class
