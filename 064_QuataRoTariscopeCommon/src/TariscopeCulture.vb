Imports Microsoft.Win32
Imports QuataRo.Shared

''' <summary>
'''  Reading the Tariscope application culture
''' </summary>
Public Class TariscopeCulture
    ''' <summary>
    ''' reads the application culture from
    ''' HKEY_LOCAL_MACHINE\SOFTWARE\QuataRo\Tariscope\Culture[Default] and writes it to the log
    ''' </summary>
    Public Shared Sub InitializeApplicationCulture()
        ' The culture name is only logged here. A missing key leaves regKey as Nothing, and
        ' the exception is swallowed with nothing logged. A missing default value yields "en".
        Try
            Dim cultureName As String
            Dim regKey As RegistryKey
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\QuataRo\Tariscope\Culture", False)
            cultureName = regKey.GetValue(String.Empty, "en", RegistryValueOptions.None).ToString()
            Logger.Debug(String.Format("Current application culture set to: {0}", cultureName))
        Catch
        End Try
    End Sub
End Class
