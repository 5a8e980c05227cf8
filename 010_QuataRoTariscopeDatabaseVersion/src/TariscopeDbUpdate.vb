' Upgrades a database one step at a time using embedded SQL scripts whose resource names have the
' form custom_<from>_<to>. The constructor collects those names into a sorted list; Init or InitCN
' must supply the connection before Start is called. Start reads the stored version, syncs the
' culture setting, and walks the sorted names, running each script whose from-part equals the
' current version and advancing the version after it, so a chain of steps completes in one pass
' only when the names sort in chain order. Progress and the outcome are reported through events
' and a log file.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic

Public Class TariscopeDbUpdate
    ''' <summary>
    ''' Three-digit version text, updated as each step completes.
    ''' </summary>
    Private Version As String
    Private cn As SqlConnection = Nothing
    Private cnString As String = ""
    ''' <summary>
    ''' Key and value are both the resource name, so scripts are visited in name order.
    ''' </summary>
    Private ReadOnly lstResources As New SortedList
    Private ReadOnly LogPath As String = ""
    Public ShowProgress As Boolean = False
    Private Const CultureCodeKey As String = "CultureCode"

    Public Event UpgradeProgress(VersionFrom As String, VersionTo As String)
    Public Event UpgradeComplete(UpgradeFailed As Boolean)

    Private Sub UpgradeVersion(VFrom As String, vTo As String)
        Dim strPiece As String = String.Empty

        ' Does nothing unless the database is exactly at VFrom.
        If Version = VFrom Then
            RaiseEvent UpgradeProgress(VFrom, vTo)
            System.IO.File.AppendAllText(LogPath, DateTime.Now & " ---UPGRADE to " & vTo & vbCrLf)

            ' The Unicode migration opens its own connection from cnString and runs before this
            ' step's script.
            If VFrom = "094" Then
                System.IO.File.AppendAllText(LogPath, $"---UPGRADE database to unicode (093){vbCrLf}")
                Dim uni As New MigrateToUnicode
                uni.ConnectionString = cnString
                uni.Start()
            End If

            ' The script is split on CR and a leading LF is stripped from each piece, so CRLF text
            ' gives clean lines; lines collect into a batch until a line that is just GO, in any
            ' case, executes it.
            Dim resources() As String = Split(My.Resources.ResourceManager.GetObject($"custom_{VFrom}_{vTo}").ToString, vbCr)

            For Each strLine As String In resources
                If strLine.StartsWith(vbLf) Then
                    strLine = strLine.TrimStart(ControlChars.Lf)
                End If

                If String.Compare(strLine.Trim, "GO", True) = 0 Then
                    Dim cmd As New SqlCommand(strPiece, cn)
                    cmd.CommandTimeout = 0

                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        ' A failed batch is logged and the upgrade stops. The version is not
                        ' advanced.
                        System.IO.File.AppendAllText(LogPath, $"Error upgrading to {vTo} at statement:{vbCrLf}{strPiece}{vbCrLf}{vbCrLf}{DateTime.Now} ----ERROR TEXT:{ex.Message}{vbCrLf}")
                        Throw
                    End Try

                    strPiece = String.Empty
                Else
                    ' Text after the last GO line is never executed.
                    strPiece = $"{strPiece}{strLine}{vbCrLf}"
                End If
            Next

            ' The version advances only after every batch succeeded; a False result from
            ' SetProperty is ignored.
            Version = vTo
            Properties.SetProperty(cn, "version", Version, "version")
        End If
    End Sub

    ''' <summary>
    ''' Try a version upgrade from current to last avalaible version
    ''' </summary>
    Public Sub Start()
        Try
            Version = GetVersion()
            Try
                ' If writing back the current version fails, UpgradeComplete(True) is raised
                ' before any script runs.
                Properties.SetProperty(cn, "version", Version, "version")
            Catch
                RaiseEvent UpgradeComplete(True)
                Exit Sub
            End Try

            SetLanguege(cn)

            Dim dicEnumerator = lstResources.GetEnumerator

            While dicEnumerator.MoveNext
                Dim dicDItem As DictionaryEntry = CType(dicEnumerator.Current, DictionaryEntry)
                ' "custom_094_095" splits into custom, 094 and 095; because UpgradeVersion updates
                ' Version, later names in the same pass can match the new version.
                Dim parts = dicDItem.Key.Split("_")

                If Version = parts(1) Then UpgradeVersion(parts(1), parts(2))
            End While

            RaiseEvent UpgradeComplete(False)
        Catch ex As Exception
            ' UpgradeComplete is raised with a failure flag on this path.
            System.IO.File.AppendAllText(LogPath, $"---Upgrade error {ex.Message}{vbCrLf}")
            RaiseEvent UpgradeComplete(True)
        End Try
    End Sub

    ''' <summary>
    ''' Obtain database version
    ''' </summary>
    ''' <returns>Version of database.</returns>
    Public Function GetVersion() As String
        Dim minor = Properties.GetProperty(cn, "version")
        Dim i As Integer

        ' Numeric values are zero-padded, so "94" becomes "094" and matches resource names;
        ' non-numeric text is returned unchanged.
        If Integer.TryParse(minor, i) Then minor = $"{CInt(minor):000}"

        Return minor
    End Function

    ''' <summary>
    ''' Get the last availible version that database will be upgraded to
    ''' </summary>
    ''' <returns>Version of database.</returns>
    Public Function GetLastVersion() As String
        Dim values As IList = lstResources.GetValueList()
        ' Takes the last sorted name, so "custom_100_101" gives "101"; an empty list throws.
        Dim parts = values(values.Count - 1).ToString.Split("_")

        Return parts(2)
    End Function

    ''' <summary>
    ''' Create the sql connection to database
    ''' </summary>
    ''' <param name="connectionString">Connection string to database</param>
    Public Sub Init(connectionString As String)
        cnString = connectionString

        cn = New SqlConnection(cnString)
        cn.Open()
    End Sub

    Public Sub InitCN(dbConnection As SqlConnection, connectionString As String)
        cnString = connectionString
        ' The caller's connection is used as given and must already be open for the property
        ' commands to run.
        cn = dbConnection
    End Sub

    Public Sub New()
        Try
            LogPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Catch
            ' Falls back to the common application data folder if the documents lookup throws.
            LogPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        End Try

        LogPath = Path.Combine(LogPath, "tsdbupgrade.log")

        Dim a = System.Reflection.Assembly.GetExecutingAssembly
        Dim resources = a.GetManifestResourceNames()

        For Each resource As String In resources
            Try
                ' Manifest streams not in .resources format throw and are skipped by the empty
                ' Catch, as is a duplicate key rejected by SortedList.Add.
                Using r As ResourceReader = New ResourceReader(a.GetManifestResourceStream(resource))
                    Dim dicEnumerator = r.GetEnumerator

                    While dicEnumerator.MoveNext
                        If dicEnumerator.Key.ToString.StartsWith("custom_") Then lstResources.Add(dicEnumerator.Key, dicEnumerator.Key)
                    End While
                End Using
            Catch

            End Try
        Next
    End Sub

    Private Sub SetLanguege(cn As SqlConnection)
        Dim CultureCode As String = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
        Dim cmd = cn.CreateCommand
        cmd.CommandText = String.Format("Select top 1 Value from Settings where [Key] = '{0}'", CultureCodeKey)
        Dim value As Object = cmd.ExecuteScalar

        ' ExecuteScalar returns Nothing when no row exists, which leads to an insert; an existing
        ' row is updated only when it differs from the UI language.
        If value Is Nothing OrElse value.ToString <> CultureCode Then
            Dim strStmt As String = String.Empty

            If value IsNot Nothing Then
                strStmt = String.Format("Update Settings Set Value = @value ,[Description]='' Where [Key] = '{0}'", CultureCodeKey)
            Else
                strStmt = String.Format("Insert Into Settings ([Key], Value, [Description]) Values('{0}',@value,'')", CultureCodeKey)
            End If

            cmd.CommandText = strStmt
            cmd.Parameters.AddWithValue("@value", CultureCode)
            cmd.ExecuteNonQuery()
        End If
    End Sub
End Class
