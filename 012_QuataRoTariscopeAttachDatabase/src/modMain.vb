' Prompts for a SQL Server connection and restores a bundled clean backup into a named database.
' Main takes the database name and message title from the command line and seeds the dialog from
' the stored connection string or a local integrated-security default. It shows the dialog
' repeatedly until the restore form reports OK. The dialog's connection string is saved, while its
' hidden-catalog (master) string opens the connection the restore uses.
Imports Microsoft.Data.SqlClient
Imports System.IO
Imports QuataRo.Tariscope.WebAdministration
Imports QuataRo.Tariscope.Common

Module modMain

    Private Const SQL_MASTER_CATALOG As String = "master"

    Public AppName As String = "Tariscope"

    <STAThread>
    Sub Main()
        TariscopeCulture.InitializeApplicationCulture()

        Application.EnableVisualStyles()

        Dim args = Environment.GetCommandLineArgs()
        ' Index 0 of GetCommandLineArgs is the executable path, so the database name is the first
        ' user argument and this title is the second.
        If args.Length > 2 Then AppName = args(2)

        Dim databaseName = "Tariscope"
        If args.Length > 1 Then databaseName = args(1)

        Dim force = args.Contains("Force")

        Dim rc = ConnectionString.Read()
        ' A blank or whitespace stored string falls back to integrated security on this machine,
        ' and either branch forces the catalog to databaseName.
        Dim connectionsettings = IIf(String.IsNullOrWhiteSpace(rc),
            New SqlConnectionStringBuilder() With {.DataSource = Environment.MachineName,
                                                          .InitialCatalog = databaseName,
                                                          .IntegratedSecurity = True},
            New SqlConnectionStringBuilder(rc) With {.InitialCatalog = databaseName})

        Using dlg As New ConnectionDialog.SQLConnectionDialog(connectionsettings)

            dlg.SetupAndLockCataloge(databaseName)

            Dim result As DialogResult = 0
            Do While result <> DialogResult.OK
                ' Set before each showing so the hidden connection string targets master, not the
                ' database being restored.
                dlg.HiddenDatabase = SQL_MASTER_CATALOG
                If dlg.ShowDialog = DialogResult.OK Then

                    Dim connectionSettings2 = New SqlConnectionStringBuilder(dlg.GetConnectionString())
                    Call ConnectionString.Write(connectionSettings2.ToString())

                    Dim connectionsettings3 = New SqlConnectionStringBuilder(dlg.GetConnectionWithHidenString)
                    Using cn = New SqlConnection(connectionsettings3.ToString)
                        Try
                            cn.Open()

                            Using pg As New frmRestoreStatus With {.ActiveConnection = cn, .ConnectionSettings = connectionSettings2, .DataPartitionName = databaseName, .LogPartitionName = databaseName + "_log", .DirectoryName = My.Application.Info.DirectoryPath}
                                ' For the default name this resolves to
                                ' Database\tariscope_clear.bak under the application directory.
                                pg.BackupItems.Add(Path.Combine(My.Application.Info.DirectoryPath, $"Database\{databaseName.ToLower}_clear.bak"))
                                result = pg.StartProcess()
                            End Using
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Finally
                            cn.Close()

                        End Try
                    End Using
                    ' Every accepted dialog leaves exit code 1, and only cancelling sets 0. An
                    ' exception leaves result unchanged, so the dialog reappears.
                    Environment.ExitCode = 1

                Else
                    Environment.ExitCode = 0
                    Exit Do
                End If
            Loop

        End Using

        Environment.Exit(Environment.ExitCode)
    End Sub


End Module
