' Resolves the directories that the application stores data in. These are Tariscope or QuataRo
' folders under the machine-wide, local and roaming application-data roots, each created when
' first requested, plus a Reports folder placed relative to the running assembly.
Imports System.IO
Imports System.Reflection
Imports System.Security.AccessControl
Imports QuataRo.Shared
Public Class TariscopeCommonPath
    Public Shared Function GetTariscopeCommonFolder() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Tariscope")
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

    Public Shared Function GetQuataRoCommonFolder() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "QuataRo")
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

    Public Shared Function GetTariscopeLocalFolder() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tariscope")
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

    Public Shared Function GetTariscopeRoamingFolder() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Tariscope")
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

    Public Shared Function GetTariscopeReportsFolder() As String
        ' CodeBase is a file URI, and LocalPath turns it back into a file-system path. Reports
        ' sits one level above the assembly's folder, so App\bin\Common.dll yields App\Reports,
        ' and this folder is not created here.
        Dim codeBase As Uri = New System.Uri(Assembly.GetExecutingAssembly().CodeBase)
        Return Path.Combine(Directory.GetParent(Path.GetDirectoryName(codeBase.LocalPath)).FullName, "Reports")
    End Function
End Class
