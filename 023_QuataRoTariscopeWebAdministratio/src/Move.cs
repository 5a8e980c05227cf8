/*
 * Moves a database's files to another directory by detaching the database, moving each file and
 * attaching it again from the new paths. StartMove checks the destination and opens a master
 * connection on the caller's thread. It then runs StartProcess on a new thread, so all later
 * events come from that thread. The steps share one command whose text is swapped between them.
 * The @dbName parameter, added when the file names are read, stays on that command for both detach
 * attempts.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Data.Common;

namespace QuataRo.Tariscope.WebAdministration.Database.Management
{
	public class Move
	{
		public event MoveEventHandler MoveError;

		public event MoveEventHandler MoveCompleted;

		public event MoveEventHandler MoveInProgress;

		public event MoveEventHandler MoveWrongDestination;

		SqlConnection cn;

		SqlCommand cmd;

		public string DatabaseName { get; private set; }

		public string NewDestination { get; private set; }

		public void StartMove(string DatabaseName, string NewDestination)
		{
			this.DatabaseName = DatabaseName;
			this.NewDestination = NewDestination;
			// A null, blank or missing destination raises MoveWrongDestination and returns before
			// any connection or thread is created.
			if (string.IsNullOrWhiteSpace(NewDestination) || !Directory.Exists(NewDestination))
			{
				MoveWrongDestination?.Invoke(this, new MoveEventArg(false, NewDestination));
				return;
			}
			try
			{
				cn = TariscopeSettings.Connection.GetMasterConnection();
			}
			catch (Exception ex)
			{
				MoveError?.Invoke(this, new MoveEventArg(false, ex.Message));
				return;
			}
			cn.InfoMessage += CnInfoMessage;
			cmd = new SqlCommand("", cn) { CommandTimeout = 0 };
			new System.Threading.Thread(StartProcess).Start();
		}
		#region Helperfunctions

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
				// ROLLBACK IMMEDIATE ends other sessions and rolls back their open work. Setting
				// MULTI_USER before it may fail without being reported. A failure here raises
				// MoveError, but the caller still retries the detach.
				cmd.CommandText = "ALTER DATABASE [" + DatabaseName.Replace("]", "]]") + "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE";
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				MoveError?.Invoke(this, new MoveEventArg($"{1} {ex.Message}"));
			}
		}

		private void StartProcess()
		{
			try
			{
				#region Get file names

				cmd.CommandText = "EXEC sp_helpdb @dbName";
				cmd.Parameters.Clear();
				cmd.Parameters.AddWithValue("@dbName", DatabaseName);
				List<string> fileNames = new List<string>();
				using (var dr = cmd.ExecuteReader())
				{
					// sp_helpdb returns a database summary first; the second result set has one
					// row per file, and its filename column holds the physical path.
					dr.NextResult();
					while (dr.Read())
					{
						fileNames.Add(dr["filename"].ToString().Trim());
					}
				}

				#endregion
				#region Detaching

				cmd.CommandText = "EXEC master.dbo.sp_detach_db @dbname = @dbName";
				try
				{
					cmd.ExecuteNonQuery();
				}
				catch (SqlException ex)
				{
					// On error number 3703, other connections are dropped and the detach is
					// retried once. Any other failure raises MoveError and stops.
					if (ex.Number == 3703)
					{
						KillActiveConnections();
						try
						{
							// The text is set again because KillActiveConnections replaced it.
							cmd.CommandText = "EXEC master.dbo.sp_detach_db @dbname = @dbName";
							cmd.ExecuteNonQuery();
						}
						catch (Exception ex2)
						{
							MoveError?.Invoke(this, new MoveEventArg(false, ex2.Message));
							return;
						}
					}
					else
					{
						MoveError?.Invoke(this, new MoveEventArg(false, ex.Message));
						return;
					}
				}
				catch (Exception ex)
				{
					MoveError?.Invoke(this, new MoveEventArg(false, ex.Message));
					return;
				}

				#endregion
				#region File moving

				var newFileNames = new List<string>();
				foreach (var fl in fileNames)
				{
					// Only the file name is kept, so C:\Data\db.mdf moved to D:\New becomes
					// D:\New\db.mdf.
					var finalName = Path.Combine(NewDestination, Path.GetFileName(fl));
					try
					{
						File.Move(fl, finalName);
					}
					catch (Exception ex)
					{
						// The first failed move stops the loop; files already moved stay at the
						// destination and no attach is run.
						MoveError?.Invoke(this, new MoveEventArg(false, ex.Message + ": " + finalName));
						return;
					}
					// Single quotes are doubled for the T-SQL literal, so it's.mdf is written as
					// N'...it''s.mdf'.
					newFileNames.Add("( FILENAME = N'" + finalName.Replace("'", "''") + "')");
				}

				#endregion
				#region Attaching

				cmd.CommandText = $"CREATE DATABASE [{DatabaseName.Replace("]", "]]")}] ON {string.Join(",", newFileNames.ToArray())} FOR ATTACH";
				cmd.ExecuteNonQuery();

				#endregion
				#region Checks and invokes

				MoveCompleted?.Invoke(this, new MoveEventArg(true));

				#endregion
			}
			catch (Exception ex)
			{
				MoveError?.Invoke(this, new MoveEventArg(false, ex.Message));
			}
		}

		private void CnInfoMessage(object sender, Microsoft.Data.SqlClient.SqlInfoMessageEventArgs e)
		{
			MoveInProgress?.Invoke(this, new MoveEventArg(false, e.Message));
		}
		#endregion
	}
}
