' Reads and writes string settings in one fixed registry subkey, under HKEY_CURRENT_USER by
' default or HKEY_LOCAL_MACHINE when IsHKLM is set. Reads swallow every error and fall back to the
' caller's default, but writes let errors reach the caller.
Imports Microsoft.Win32
Public Class PersistVariables

    Private Const RegKeyPath As String = "SOFTWARE\QuataRo\Tariscope"

    ''' <summary>
    ''' All values live under SOFTWARE\QuataRo\Tariscope. A missing key makes OpenSubKey return
    ''' Nothing, and that failure, like any other, yields DefaultValue.
    ''' </summary>
    Public Shared Function ReadValue(Key As String, DefaultValue As String, Optional IsHKLM As Boolean = False) As String
        Try
            Dim CurKey As RegistryKey
            If (IsHKLM) Then
                CurKey = Registry.LocalMachine
            Else
                CurKey = Registry.CurrentUser
            End If
            Using SubKey As RegistryKey = CurKey.OpenSubKey(RegKeyPath, False)
                ' When the key exists but has no value with this name, GetValue itself returns
                ' DefaultValue.
                Return CStr(SubKey.GetValue(Key, DefaultValue, RegistryValueOptions.None))
            End Using
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    Public Shared Sub SaveValue(Key As String, Value As String, Optional IsHKLM As Boolean = False)
        Dim CurKey As RegistryKey
        If (IsHKLM) Then
            CurKey = Registry.LocalMachine
        Else
            CurKey = Registry.CurrentUser
        End If
        ' CreateSubKey opens the key or creates the whole path, so the first save also works when
        ' the key does not exist yet.
        Using SubKey As RegistryKey = CurKey.CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
            SubKey.SetValue(Key, Value)
        End Using
    End Sub

End Class
