' Starts the database-move tool by choosing SQL Server connection settings, opening a connection
' and showing the move form with it. When any command-line argument is given, the first argument
' is parsed as the connection string; otherwise the user picks settings in a connection dialog.
' Either way, the open connection and its builder are handed to the move form.
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports QuataRo.Tariscope.WebAdministration.ConnectionDialog
Imports QuataRo.Tariscope.Common

Module modMain
    Sub Main()


        TariscopeCulture.InitializeApplicationCulture()
        Application.EnableVisualStyles()

        Try
            Dim defaultSettings = New SqlConnectionStringBuilder()
            defaultSettings.DataSource = Environment.MachineName
            defaultSettings.InitialCatalog = "Tariscope"
            defaultSettings.IntegratedSecurity = True
            Using frm As SQLConnectionDialog = New SQLConnectionDialog(defaultSettings)
                ' The dialog's catalog is fixed to master.
                frm.SetupAndLockCataloge("master")
                ' OrElse short-circuits, so the dialog is never shown when arguments exist.
                If (My.Application.CommandLineArgs.Count > 0) OrElse (frm.ShowDialog() = DialogResult.OK) Then
                    Dim frmMove As frmMoveDatabase = New frmMoveDatabase
                    If My.Application.CommandLineArgs.Count > 0 Then
                        Try
                            If My.Application.CommandLineArgs.Contains("/a") Then
                                frmMove.ConnectionSettings = New SqlConnectionStringBuilder(My.Application.CommandLineArgs(0))
                            Else
                                frmMove.ConnectionSettings = New SqlConnectionStringBuilder(My.Application.CommandLineArgs(0))
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                            ' Stops on an unparsable argument before any connection is attempted.
                            Exit Sub
                        End Try
                    Else
                        frmMove.ConnectionSettings = frm.GetConnectionBuilder()
                    End If
                    frmMove.Connection = New SqlConnection(frmMove.ConnectionSettings.ConnectionString)
                    ' Opened before the form is shown; a failure here reaches the outer handler.
                    frmMove.Connection.Open()

                    frmMove.DefaultDatabaseName = "Tariscope"
                    frmMove.ShowDialog()
                    frmMove.Dispose()
                End If

            End Using


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


End Module
