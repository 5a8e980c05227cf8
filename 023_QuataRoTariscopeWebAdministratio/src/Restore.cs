/*
 * Restores a database from a chain of backup files applied in order over a master connection.
 * StartRestore reads each file's header and stores "path:position" entries. It then calls
 * RestoreDatabase, which starts an asynchronous RESTORE for the item at CurrentIndex.
 * OnExecuteComplete advances the index and calls RestoreDatabase again until the list is
 * exhausted. After the last item it checks the database, logs the restore, closes the connection
 * and raises RestoreCompleted.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using System.IO;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
	public class Restore
	{

		public event RestoreEventHandler RestoreError;

		public event RestoreEventHandler RestoreCompleted;

		public event RestoreEventHandler RestoreInProgress;

		public event RestoreEventHandler RestoreFileNotFound;

		public event RestoreEventHandler RestoreWrongForcePath;

		int CurrentIndex;
		List<string> BackupItems;
		bool KillConnections;
		string dbName;

		SqlConnection cn;

		SqlCommand cmd;

		public string ForcePath { get; set; }

		public string DatabaseName
		{
			get => dbName;
			// Setting the name also resets the logical names used by the MOVE clauses: "Sales"
			// gives data "Sales" and log "Sales_log". To override the data name, set
			// DataPartitionName after this.
			set
			{
				dbName = value;
				DataPartitionName = value;
				LogPartitionName = value + "_log";
			}
		}

		public string DataPartitionName { get; set; }

		public string LogPartitionName { get; private set; }

		public Restore()
		{
			CurrentIndex = 0;
			BackupItems = new List<string>();
			KillConnections = false;
			ForcePath = "";
		}

		public void StartRestore(IEnumerable<string> files)
		{

			cn = TariscopeSettings.Connection.GetMasterConnection();

			BackupItems = new List<string>();

			foreach (var f in files)
			{
				AddFile(cn, f);
			}

			cn.InfoMessage += CnInfoMessage;

			cmd = new SqlCommand("", cn);

			RestoreDatabase();
		}

		#region Helper functions
		private void RestoreDatabase()
		{
			if (BackupItems.Count == 0)
			{
				RestoreFileNotFound?.Invoke(this, new RestoreEventArg(false));
				return;
			}

			if (!string.IsNullOrWhiteSpace(ForcePath) && !Directory.Exists(ForcePath))
			{
				RestoreWrongForcePath?.Invoke(this, new RestoreEventArg(false));
				return;
			}

			var filepath = BackupItems[CurrentIndex];

			// Once error 3101 sets this flag, it stays true, so every later item in the chain also
			// drops connections first.
			if (KillConnections)
			{
				KillActiveConnections();
			}


			// The position is read after the last colon so that a drive letter survives:
			// "C:\b\x.bak:3" gives set 3 of "C:\b\x.bak".
			var position = Convert.ToInt32(filepath.Substring(filepath.LastIndexOf(":") + 1));
			filepath = filepath.Substring(0, filepath.LastIndexOf(":"));
			cmd.CommandTimeout = 0;

			var dataPath = Path.Combine(ForcePath, DatabaseName + ".mdf");
			var logPath = Path.Combine(ForcePath, DatabaseName + "_log.ldf");
			// A non-empty ForcePath places both logical files at ForcePath\<DatabaseName>.mdf and
			// _log.ldf instead of their recorded paths.
			var dataReplacement = ForcePath.Length > 0 ? "MOVE @dataName TO @dataPath,  MOVE @logName TO @logPath," : "";
			// Every item except the last uses NORECOVERY. With three items, indexes 0 and 1 use it
			// and index 2 brings the database online.
			var hasNext = CurrentIndex < BackupItems.Count - 1 ? "NORECOVERY," : "";
			cmd.Parameters.Clear();
			cmd.Parameters.AddWithValue("@dbName", DatabaseName);
			cmd.Parameters.AddWithValue("@filepath", filepath);
			if (ForcePath.Length > 0)
			{
				cmd.Parameters.AddWithValue("@dataName", DataPartitionName);
				cmd.Parameters.AddWithValue("@dataPath", dataPath);
				cmd.Parameters.AddWithValue("@logName", LogPartitionName);
				cmd.Parameters.AddWithValue("@logPath", logPath);
			}
			// STATS = 10 makes the server report progress about every 10 percent, which reaches
			// callers as RestoreInProgress.
			cmd.CommandText = $"RESTORE DATABASE @dbName FROM DISK = @filepath WITH FILE = {position}, " +
				$"{dataReplacement} {hasNext} STATS = 10";
			cmd.BeginExecuteReader(OnExecuteComplete, this);
		}

		private void OnExecuteComplete(IAsyncResult Ar)
		{
			try
			{
				using (cmd.EndExecuteReader(Ar))
				{ }
			}
			catch(Exception ex)
			{
				// Error 3101 means the database is in use: the same item is retried after dropping
				// connections, with no limit. Any other error ends the chain, closes the connection
				// and raises RestoreError.
				if(ex is SqlException && (ex as SqlException).Number == 3101)
				{
					KillConnections = true;
					RestoreDatabase();
				}
				else
				{
					cn.Close();
					RestoreError?.Invoke(this, new RestoreEventArg(false, ex.Message));
				}
				return;
			}

			CurrentIndex++;

			if (CurrentIndex >= BackupItems.Count)
			{
				bool res = false;
				try
				{
					// Switching to the restored database serves as the success test: res is true
					// only if USE succeeds.
					var _ = new SqlCommand($"USE [{DatabaseName.Replace("]", "]]")}]", cmd.Connection).ExecuteNonQuery();
					res = true;
				}
				catch
				{
					res = false;
				}

				var cmd1 = new SqlCommand($"ab_mc_backupadd", cmd.Connection)
				{
					CommandType = System.Data.CommandType.StoredProcedure
				};

				// The parameters are fetched from the server, so the names set below must match
				// the procedure. The logged file name is the first item, still carrying its
				// ":position" suffix.
				SqlCommandBuilder.DeriveParameters(cmd1);
				cmd1.Parameters["@recdate"].Value = DateTime.Now.ToString();
				cmd1.Parameters["@type"].Value = 3;
				cmd1.Parameters["@description"].Value = $"Backup after restore";
				cmd1.Parameters["@filename"].Value = BackupItems[0];
				cmd1.Parameters["@result"].Value = 0;
				cmd1.ExecuteScalar();
				cn.Close();
				RestoreCompleted?.Invoke(this, new RestoreEventArg(res));

			}
			else
			{
				RestoreDatabase();
			}
		}

		private void KillActiveConnections()
		{
			try
			{
				cmd.CommandText = "ALTER DATABASE [" + DatabaseName.Replace("]", "]]") + "] SET MULTI_USER";
				cmd.ExecuteNonQuery();
			}
			catch
			{ }

			try
			{
				cmd.CommandText = "ALTER DATABASE [" + DatabaseName.Replace("]", "]]") + "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE";
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				RestoreError?.Invoke(this, new RestoreEventArg(false, ex.Message));
			}
		}

		private void AddFile(SqlConnection cn, string file)
		{
			cmd = new SqlCommand("RESTORE HEADERONLY FROM  DISK = @file WITH  NOUNLOAD", cn);
			cmd.Parameters.AddWithValue("@file", file);
			// Each header row is one backup set, and the loop keeps the last row's position, so
			// the newest set is restored. A value that fails to parse becomes 0.
			int position = 1;
			using (var rd = cmd.ExecuteReader())
			{
				while (rd.Read())
				{
					int.TryParse(rd["Position"].ToString(), out position);
				}
			}
			BackupItems.Add($"{file}:{position}");
		}

		private void CnInfoMessage(object sender, Microsoft.Data.SqlClient.SqlInfoMessageEventArgs e)
		{
			RestoreInProgress?.Invoke(this, new RestoreEventArg(false, e.Message));
		}
		#endregion
	}
}
