' Wraps service management for the local machine: installing and removing services through the
' advapi32 service-control functions, and querying, starting, stopping, signalling and waiting on
' them through ServiceController. Extra details such as description, account and executable path
' are read from or written to the service's key under HKLM\System\CurrentControlSet\Services. Most
' helpers catch errors and return False, an empty string or -1 instead of throwing. ServiceStatus,
' GetStatusText and GetServiceInstallText share a convention where -1 means the status could not
' be read.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ServiceProcess

Public Class ServiceInstallerAPI

    <DllImport("advapi32.dll", EntryPoint:="OpenSCManager")>
    Public Shared Function OpenSCManager(ByVal lpMachineName As String, ByVal lpSCDB As String, ByVal scParameter As Integer) As IntPtr
    End Function

    <DllImport("Advapi32.dll", EntryPoint:="CreateService")>
    Public Shared Function CreateService(ByVal SC_HANDLE As IntPtr, ByVal lpSvcName As String, ByVal lpDisplayName As String,
    ByVal dwDesiredAccess As Integer, ByVal dwServiceType As Integer, ByVal dwStartType As Integer, ByVal dwErrorControl As Integer, ByVal lpPathName As String,
    ByVal lpLoadOrderGroup As String, ByVal lpdwTagId As Integer, ByVal lpDependencies As String, ByVal lpServiceStartName As String, ByVal lpPassword As String) As IntPtr
    End Function

    <DllImport("advapi32.dll", EntryPoint:="CloseServiceHandle")>
    Public Shared Sub CloseServiceHandle(ByVal SCHANDLE As IntPtr)
    End Sub

    <DllImport("advapi32.dll", EntryPoint:="StartService")>
    Public Shared Function StartService(ByVal SVHANDLE As IntPtr, ByVal dwNumServiceArgs As Integer, ByVal lpServiceArgVectors As String) As Integer
    End Function

    <DllImport("advapi32.dll", EntryPoint:="OpenService", SetLastError:=True)>
    Public Shared Function OpenService(ByVal SCHANDLE As IntPtr, ByVal lpSvcName As String, ByVal dwNumServiceArgs As Integer) As IntPtr
    End Function

    <DllImport("advapi32.dll", EntryPoint:="DeleteService")>
    Public Shared Function DeleteService(ByVal SVHANDLE As IntPtr) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetLastError")>
    Public Shared Function GetLastError() As Integer
    End Function

    Public Shared Function InstallService(
        svcPath As String,
        svcName As String,
        svcDispName As String,
        svcUserName As String,
        svcUserPassword As String,
        Optional svcDescription As String = Nothing) As Boolean

        Const SC_MANAGER_CREATE_SERVICE = &H2
        Const SERVICE_WIN32_OWN_PROCESS = &H10
        Const SERVICE_ERROR_NORMAL = &H1
        Const SERVICE_ALL_ACCESS = &HF0000
        Const SERVICE_QUERY_CONFIG = &H1
        Const SERVICE_CHANGE_CONFIG = &H2
        Const SERVICE_QUERY_STATUS = &H4
        Const SERVICE_ENUMERATE_DEPENDENTS = &H8
        Const SERVICE_START = &H10
        Const SERVICE_STOP = &H20
        Const SERVICE_PAUSE_CONTINUE = &H40
        Const SERVICE_INTERROGATE = &H80
        Const SERVICE_USER_DEFINED_CONTROL = &H100

        ' Combines every flag constant declared above into one desired-access mask for the new
        ' service handle.
        Dim SERVICE_ACCESS As Integer = SERVICE_ALL_ACCESS Or _
                               SERVICE_QUERY_CONFIG Or _
                               SERVICE_CHANGE_CONFIG Or _
                               SERVICE_QUERY_STATUS Or _
                               SERVICE_ENUMERATE_DEPENDENTS Or _
                               SERVICE_START Or _
                               SERVICE_STOP Or _
                               SERVICE_PAUSE_CONTINUE Or _
                               SERVICE_INTERROGATE Or _
                               SERVICE_USER_DEFINED_CONTROL

        Const SERVICE_AUTO_START = 2

        Dim hSCM As IntPtr
        Dim hSvc As IntPtr

        Try
            ' Passing Nothing for both names opens the service control database on the local
            ' machine.
            hSCM = OpenSCManager(Nothing, Nothing, SC_MANAGER_CREATE_SERVICE)

            ' The handle converts to a Long, and a nonzero value counts as True in this implicit
            ' Boolean test, so zero means the open failed.
            If hSCM.ToInt64 Then
                ' The service runs in its own process and starts automatically. Passing Nothing
                ' for the load-order group and dependencies leaves them unset. svcUserName and
                ' svcUserPassword set the account it runs under.
                hSvc = CreateService(hSCM, svcName, svcDispName, SERVICE_ACCESS, _
                        SERVICE_WIN32_OWN_PROCESS, _
                        SERVICE_AUTO_START, SERVICE_ERROR_NORMAL, _
                        svcPath, Nothing, 0, _
                        Nothing, svcUserName, svcUserPassword)

                If hSvc.ToInt64 = 0 Then
                    Return False
                Else

                    ' CreateService has no description argument, so the description is written
                    ' afterwards as the Description value of the service's registry key, opened
                    ' writable.
                    If svcDescription IsNot Nothing Then
                        Using srvKey As RegistryKey = Registry.LocalMachine.OpenSubKey(String.Format("System\CurrentControlSet\Services\{0}", svcName), True)
                            srvKey.SetValue("Description", svcDescription)
                        End Using
                    End If

                    Return True
                End If

            Else
                Return False
            End If

        Catch
            ' Exceptions are rethrown rather than turned into False, unlike in the other helpers.
            ' The Finally block still closes any open handles.
            Throw

        Finally
            ' A handle that was never assigned stays IntPtr.Zero, so the nonzero test skips
            ' closing it.
            If hSCM.ToInt64 Then CloseServiceHandle(hSCM)
            If hSvc.ToInt64 Then CloseServiceHandle(hSvc)
        End Try

    End Function

    Public Shared Function UnInstallService(svcName As String) As Boolean

        Const SC_MANAGER_CREATE_SERVICE = &H40000000

        Dim hSCM As IntPtr
        Dim hSvc As IntPtr

        Try

            ' This uses a different access value from InstallService because the constants are
            ' local to each method despite sharing names.
            hSCM = OpenSCManager(Nothing, Nothing, SC_MANAGER_CREATE_SERVICE)

            If hSCM.ToInt64() Then
                Const SERVICE_ALL_ACCESS = &H10000
                hSvc = OpenService(hSCM, svcName, SERVICE_ALL_ACCESS)

                If hSvc.ToInt64() Then
                    ' DeleteService returns nonzero on success. The Boolean result reflects only
                    ' that call, and any failure along the way gives False.
                    If DeleteService(hSvc) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch
            Return False
        Finally

            ' The service handle is closed before the manager handle it was opened from.
            If hSvc.ToInt64() Then CloseServiceHandle(hSvc)
            If hSCM.ToInt64() Then CloseServiceHandle(hSCM)
        End Try

    End Function

    Public Shared Function IsServiceInstalled(svcName As String) As Boolean

        Try
            ' Constructing a ServiceController does not check that the service exists. Reading
            ' Status does, and throws when no such service exists, which the Catch turns into
            ' False.
            Using scServiceController As ServiceController = New ServiceController(svcName)
                Dim scStatus = scServiceController.Status
            End Using
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Shared Function ServiceStatus(svcName As String) As ServiceProcess.ServiceControllerStatus

        Try
            Using scServiceController As ServiceController = New ServiceController(svcName)
                Return scServiceController.Status
            End Using
        Catch
            ' -1 is not a defined ServiceControllerStatus member. GetStatusText maps it to the
            ' not-installed text, and GetServiceInstallText tests for it to choose the install
            ' text.
            Return -1
        End Try

    End Function

    Public Shared Function IsServiceRunning(svcName As String) As Boolean

        Try
            Using scServiceController As ServiceController = New ServiceController(svcName)
                Return scServiceController.Status = ServiceControllerStatus.Running
            End Using
        Catch
            Return False
        End Try

    End Function

    Public Shared Function GetServiceUsername(svcName As String) As String

        Try
            ' If the service key does not exist, OpenSubKey yields Nothing. The following GetValue
            ' then throws, and the Catch returns String.Empty.
            Using srvKey As RegistryKey = Registry.LocalMachine.OpenSubKey(String.Format("System\CurrentControlSet\Services\{0}", svcName))
                ' ObjectName holds the account the service runs under.
                Dim val = srvKey.GetValue("ObjectName")
                Return CStr(val)
            End Using
        Catch
            Return String.Empty
        End Try

    End Function

    Public Shared Function GetServiceExecutable(svcName As String) As String

        Try
            Using srvKey As RegistryKey = Registry.LocalMachine.OpenSubKey(String.Format("System\CurrentControlSet\Services\{0}", svcName))
                ' ImagePath holds the service's command line as stored in the registry.
                Dim val = srvKey.GetValue("ImagePath")
                Return CStr(val)
            End Using
        Catch
            Return String.Empty
        End Try

    End Function

    Public Shared Function ServiceSendSignal(svcName As String, signal As Integer) As Boolean

        Try
            Using scServiceController As ServiceController = New ServiceController(svcName)
                ' Sends signal as a custom control code. An unknown service or a rejected code
                ' throws, and the Catch returns False.
                scServiceController.ExecuteCommand(signal)
                Return True
            End Using
        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Overloads the imported StartService by taking only a name. Start asks the service to start
    ''' and returns without waiting, so pair it with WaitForStatus to confirm it reached Running.
    ''' </summary>
    Public Shared Function StartService(svcName As String) As Boolean

        Dim scServiceController As ServiceController = New ServiceController(svcName)

        Try
            scServiceController.Start()
            Return True
        Catch ex As Exception
            Return False
        Finally
            scServiceController.Dispose()
        End Try

    End Function

    Public Shared Function StopService(svcName As String) As Boolean

        Dim scServiceController As ServiceController = New ServiceController(svcName)

        Try
            ' Stop also returns before the service has stopped. True only means the request was
            ' accepted.
            scServiceController.Stop()
            Return True
        Catch ex As Exception
            Return False
        Finally
            scServiceController.Dispose()
        End Try

    End Function

    Public Shared Function WaitForStatus(svcName As String, stat As ServiceControllerStatus) As Boolean

        Dim scServiceController As ServiceController = New ServiceController(svcName)

        Try
            ' Blocks for up to 10 seconds. If the status is not reached in time, the timeout
            ' exception is caught and False is returned.
            scServiceController.WaitForStatus(stat, TimeSpan.FromSeconds(10))
            Return True
        Catch ex As Exception
            Return False
        Finally
            scServiceController.Dispose()
        End Try

    End Function

    Public Shared Function GetStatusText(status As ServiceControllerStatus) As String
        Dim text As String = ""

        Select Case status
            Case ServiceControllerStatus.Stopped
                text = My.Resources.ServiceControl.StateStopped
            Case ServiceControllerStatus.StopPending
                text = My.Resources.ServiceControl.StateStopPending
            Case ServiceControllerStatus.Running
                text = My.Resources.ServiceControl.StateRunning
            Case ServiceControllerStatus.StartPending
                text = My.Resources.ServiceControl.StateStartPending
            Case ServiceControllerStatus.Paused
                text = My.Resources.ServiceControl.StatePaused
            Case ServiceControllerStatus.PausePending
                text = My.Resources.ServiceControl.StatePausePending
            Case ServiceControllerStatus.ContinuePending
                text = My.Resources.ServiceControl.StateContinuePending
            Case Else
                ' Any value outside the seven defined states, including the -1 from ServiceStatus,
                ' is shown as not installed.
                text = My.Resources.ServiceControl.StateNotInstalled
        End Select

        Return text

    End Function
    Public Shared Function GetServiceActionText(svcState As ServiceControllerStatus) As String

        ' Only Running gives the stop label. Every other state, including -1, gives the start
        ' label.
        If svcState = ServiceControllerStatus.Running Then
            Return My.Resources.ServiceControl.ServiceStop
        Else
            Return My.Resources.ServiceControl.ServiceStart
        End If

    End Function

    Public Shared Function GetServiceInstallText(svcState As ServiceControllerStatus) As String

        ' The install label is offered only for the -1 status that ServiceStatus returns when the
        ' service cannot be queried. Any real status offers uninstall.
        If svcState = -1 Then
            Return My.Resources.ServiceControl.ServiceInstall
        Else
            Return My.Resources.ServiceControl.ServiceUninstall
        End If

    End Function

End Class
