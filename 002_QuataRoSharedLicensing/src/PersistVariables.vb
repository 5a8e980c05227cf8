Imports Microsoft.Win32
''' <summary>
''' Reads and saves string values under one fixed software subkey, in either HKLM or HKCU. It also
''' supplies the shared data folder where key files are kept.
''' </summary>
Friend Class PersistVariables
    Private Const RegKeyPath As String = "SOFTWARE\QuataRo\Flow Collector"

    Public Shared Function ReadValue(Key As String, DefaultValue As String, Optional IsHKLM As Boolean = False) As String
        Try
            Dim Res As RegistryKey
            If IsHKLM Then
                Res = Registry.LocalMachine

            Else
                Res = Registry.CurrentUser
            End If

            ' A missing subkey makes OpenSubKey return Nothing, and the call then throws. That
            ' error, a missing value and any access error all return DefaultValue.
            Return CStr(Res.OpenSubKey(RegKeyPath, False).GetValue(Key, DefaultValue, RegistryValueOptions.None))
        Catch
            Return DefaultValue
        End Try
    End Function

    Public Shared Sub SaveValue(Key As String, Value As String, Optional IsHKLM As Boolean = False)
        Dim Res As RegistryKey
        If IsHKLM Then
            Res = Registry.LocalMachine

        Else
            Res = Registry.CurrentUser
        End If

        ' CreateSubKey opens the subkey or creates it if absent. Writing under HKLM usually needs
        ' admin rights, and failures propagate to the caller.
        Res.CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue(Key, Value)
    End Sub

    ''' <summary>
    ''' Creates the folder under common application data on first use, so callers can write files
    ''' into the returned path immediately.
    ''' </summary>
    Public Shared Function GetCommonFolder() As String
        Dim res As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Flow Collector")
        If Not IO.Directory.Exists(res) Then
            IO.Directory.CreateDirectory(res)
        End If
        Return res
    End Function

End Class
