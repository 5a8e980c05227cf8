using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
    /// <summary>
    /// Runs one backup at a time on a background thread; progress, completion and failure are
    /// reported only through the events below, raised on that thread.
    /// </summary>
    public class Backup
    {
		public event BackupEventHandler BackupCompleted;

		public event BackupEventHandler BackupInProgress;

		public event BackupEventHandler BackupError;

		public event BackupEventHandler DirectoryNotFoundException;

		private Thread thread;

		public string SaveLocation { get; private set; }

		public string FullBackupString { get; set; }

		public string DiffBackupString { get; set; }

		public Backup()
		{
		}

		public Backup(string location)
		{
			SetSaveLocation(location);
		}

		/// <summary>
		/// Checks if the given location exists.
		/// If the location doesn't exists it returns false and fires the "DirectoryNotFoundException"
		/// If the location exists it stores it locally into the SaveLocation property and returns true
		/// </summary>
		/// <param name="location"></param>
		/// <returns></returns>
		public bool SetSaveLocation(string location)
		{
			if (!Directory.Exists(location))
			{
				DirectoryNotFoundException?.Invoke(this, new BackupEventArg(location));
				return false;
			}

			SaveLocation = location;
			return true;
		}

		/// <summary>
		/// Creates a full backup of the current database in the save location.
		/// This function is asyncronous
		/// The FullBackupString value is stored as the description of the backup record
		/// </summary>
		public void CreateFullBackup()
		{
			thread = new Thread(BackupProcess);
			thread.Start(new BackupProcessArguments { Path = this.SaveLocation, IsFullbackup = true });
		}

		/// <summary>
		/// Creates a differential backup of the current database in the save location.
		/// This function is asyncronous
		/// The DiffBackupString value is stored as the description of the backup record
		/// </summary>
		public void CreateDifferentialBackup()
		{
			thread = new Thread(BackupProcess);
			thread.Start(new BackupProcessArguments { Path = this.SaveLocation, IsFullbackup = false });
		}

		/// <summary>
		/// The actual procedure that will do the backup. Takes in account for differential vs fulll backup as well as location path.
		/// </summary>
		/// <param name="obj">BackupProcessArguments</param>
		private void BackupProcess(object obj)
        {
			try
			{
				using var cn = TariscopeSettings.Connection.GetConnection();
				var Args = obj as BackupProcessArguments;
				string f;

				if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
				{
					f = $"{Args.Path}\\{(Args.IsFullbackup ? "full_tariscope_" : "diff_tariscope_")}{DateTime.Now:yyyyMMddHHmmss}.bak";
				}
				else
				{
					f = $"{Args.Path}/{(Args.IsFullbackup ? "full_tariscope_" : "diff_tariscope_")}{DateTime.Now:yyyyMMddHHmmss}.bak";
				}

				// Subscribed before the BACKUP runs so server info messages reach BackupInProgress
				// while it executes.
				cn.InfoMessage += CnInfoMessage;

				var dbName = new SqlConnectionStringBuilder(TariscopeSettings.Connection.ConnectionString).InitialCatalog;

				// CommandTimeout 0 means no client timeout, since a full backup of a large
				// database can run for a long time.
				var cmd = new SqlCommand($"BACKUP DATABASE @dbName TO Disk=@file {(Args.IsFullbackup ? string.Empty : "WITH DIFFERENTIAL")}", cn) { CommandTimeout = 0 };
				cmd.Parameters.AddWithValue("@dbName", dbName);
				cmd.Parameters.AddWithValue("@file", f);
				// The reader is opened and disposed only to drive the statement to completion; it
				// returns no rows.
				using (var cr = cmd.ExecuteReader())
				{
				}

				// Record type 0 marks a full backup and 1 a differential; restores record type 3.
				new Backups(cn).Add(DateTime.Now, Args.IsFullbackup == true ? 0 : 1, Args.IsFullbackup == true ? FullBackupString : DiffBackupString, f, 0);

				Properties.SetProperty(cn, "LASTBACKUP", DateTime.Now.ToString(), "Date of the latest backup");
				BackupCompleted?.Invoke(this, new BackupEventArg(true, f));
			}
			catch (Exception ex)
			{
				// Only the message is passed on, so listeners get no exception type or stack
				// trace.
				BackupError?.Invoke(this, new BackupEventArg(ex.Message));
			}
			finally
			{
				// Cleared on every exit path so the field never refers to a finished thread.
				thread = null;
			}
        }

		private void CnInfoMessage(object sender, Microsoft.Data.SqlClient.SqlInfoMessageEventArgs e)
		{
			BackupInProgress?.Invoke(this, new BackupEventArg(e.Message));
		}
    }

    public class BackupProcessArguments
	{
        public string Path { get; set; }

        public bool IsFullbackup { get; set; }
	}
}
