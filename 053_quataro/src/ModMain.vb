''' <summary>
''' Records the current time as the trial start for a decoded application name, ignoring any error,
''' then ends the process.
''' </summary>
Friend Module ModMain

    Public Sub Main()
        Try
            Global.quataro.QuataRo.Licensing.ApplicationLicense.SetTrialStartDate(Now, Global.quataro.QuataRo.Licensing.ApplicationLicense.DecodeString("J30SzAxYysc/Mu+Seg41slKOv+8mysAw6wPQrXy1kUw="))
        Catch ex As Exception

        End Try
        End

    End Sub

End Module
