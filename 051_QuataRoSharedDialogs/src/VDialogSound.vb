' Plays Windows system event sounds by reading, from the registry, the file path that the current
' user's sound scheme assigns to an event alias. Each shared property creates one VDialogSound for
' its alias on first use and returns that same instance on later calls. Play resolves the registry
' path, retries it under System32, and plays the file only if it exists. The listed exceptions are
' swallowed, so a missing or unreadable sound gives silence rather than an error.
Imports System.Environment
Imports System.IO
Imports System.Media
Imports Microsoft.Win32
Imports System.Security

Public NotInheritable Class VDialogSound
    Implements ISound

    ''' <summary>
    ''' Friend, so outside code gets instances only through the shared properties below.
    ''' </summary>
    Friend Sub New(ByVal soundAlias As String)
        Me.[Alias] = soundAlias
    End Sub

    ''' <summary>
    ''' Expanded once per process and used to resolve scheme entries given as relative paths.
    ''' </summary>
    Private Shared ReadOnly _system32 As String = ExpandEnvironmentVariables("%SystemRoot%\System32")
    Private Property [Alias] As String
    Public Sub Play() Implements ISound.Play
        Try
            ' Reads the default value of the event's .Current key; TryCast yields Nothing when the
            ' key is absent or the value is not a string.
            Dim soundPath As String = TryCast(Registry.GetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\.Default\" & Me.[Alias] & "\.Current", Nothing, Nothing), String)
            ' A relative entry is retried under System32. If soundPath is Nothing, Path.Combine
            ' throws ArgumentNullException, which is caught below as an ArgumentException, so
            ' nothing plays.
            If Not File.Exists(soundPath) AndAlso File.Exists(Path.Combine(_system32, soundPath)) Then
                soundPath = Path.Combine(_system32, soundPath)
            End If

            If File.Exists(soundPath) = True Then
                Using player As New SoundPlayer(soundPath)
                    player.Play()
                End Using
            End If
        Catch ex As IOException
        Catch ex As UriFormatException
        Catch ex As TimeoutException
        Catch ex As ArgumentException
        Catch ex As SecurityException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Shared _default As ISound
    Public Shared ReadOnly Property [Default] As ISound
        Get
            If _default Is Nothing Then _default = New VDialogSound(".Default")
            Return _default
        End Get
    End Property

    Private Shared _information As ISound
    Public Shared ReadOnly Property Information As ISound
        Get
            If _information Is Nothing Then _information = New VDialogSound("SystemAsterisk")
            Return _information
        End Get
    End Property

    Private Shared _question As ISound
    Public Shared ReadOnly Property Question As ISound
        Get
            If _question Is Nothing Then _question = New VDialogSound("SystemQuestion")
            Return _question
        End Get
    End Property

    Private Shared _warning As ISound
    Public Shared ReadOnly Property Warning As ISound
        Get
            If _warning Is Nothing Then _warning = New VDialogSound("SystemExclamation")
            Return _warning
        End Get
    End Property

    Private Shared _error As ISound
    Public Shared ReadOnly Property [Error] As ISound
        Get
            If _error Is Nothing Then _error = New VDialogSound("SystemHand")
            Return _error
        End Get
    End Property

    Private Shared _securitySound As ISound
    Public Shared ReadOnly Property Security As ISound
        Get
            If _securitySound Is Nothing Then
                ' Major version 6 and above use the SystemSecurity event; earlier versions use the
                ' error sound alias SystemHand instead.
                If Environment.OSVersion.Version.Major >= 6 Then
                    _securitySound = New VDialogSound("SystemSecurity")
                Else
                    _securitySound = New VDialogSound("SystemHand")
                End If
            End If
            Return _securitySound
        End Get
    End Property
End Class
