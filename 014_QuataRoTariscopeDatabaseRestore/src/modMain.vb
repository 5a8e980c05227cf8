' Entry point that gathers SQL Server connection settings and opens the backup-file chooser with
' them. If any command-line argument is present, the first is parsed as a connection string and
' the dialog is skipped; otherwise the connection dialog, locked to master, supplies them.
Imports QuataRo.Tariscope.Common
Imports QuataRo.Tariscope.WebAdministration.ConnectionDialog
Imports Microsoft.Data.SqlClient

Module modMain

	<STAThread>
	Public Sub Main()

		Application.EnableVisualStyles()
		' Initialize resource culture                        
		' The user interface of this application will be displayed according to 
		' the system locale.                        
		TariscopeCulture.InitializeApplicationCulture()

		' Dialog defaults: the local machine's server name with Windows authentication.
		Dim cb As New SqlConnectionStringBuilder
		cb.DataSource = Environment.MachineName
		cb.InitialCatalog = "Tariscope"
		cb.IntegratedSecurity = True
		Using connectionDlg As New SQLConnectionDialog(cb)
			connectionDlg.SetupAndLockCataloge("master")
			If (My.Application.CommandLineArgs.Count > 0) OrElse
			 connectionDlg.ShowDialog = DialogResult.OK Then
				Dim f As New frmChooseBackupFiles
				If My.Application.CommandLineArgs.Count > 0 Then
					' A malformed connection string shows its error and ends the program before
					' the chooser opens.
					Try
						If My.Application.CommandLineArgs.Contains("/a") Then
							f.ConnectionSettings = New SqlConnectionStringBuilder(My.Application.CommandLineArgs(0))
						Else
							f.ConnectionSettings = New SqlConnectionStringBuilder(My.Application.CommandLineArgs(0))
						End If
					Catch ex As Exception
						MessageBox.Show(ex.Message)
						Return
					End Try
				Else
					f.ConnectionSettings = connectionDlg.GetConnectionBuilder
				End If
				' Overrides the catalog from either source, so the chooser always connects to
				' master.
				f.ConnectionSettings.InitialCatalog = "master"
				f.DefaultDatabaseName = "Tariscope"
				f.DataPartitionName = "Tariscope"
				f.LogPartitionName = "Tariscope_log"
				f.ShowDialog()
				f.Dispose()
			End If
		End Using

	End Sub

End Module
