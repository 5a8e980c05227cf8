/*
 * Keeps a list of backup files found in a folder, drives a database restore from the files marked
 * included, and runs a database move, through the Restore and Move workers. LoadFiles fills Files
 * with priorities 1 to n. Include, Exclude, Move and ExcludePC then edit that list, and
 * StartRestore hands the included paths to Restore in list order. InitRestore or InitMove must run
 * before the matching set and start calls. The worker events update the status properties and
 * messages that callers read afterwards, building the messages from caller-set texts.
 */
using QuataRo.Tariscope.WebAdministration.Database.Management;
using QuataRo.Tariscope.WebAdministration.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class DatabaseBackupManager
	{
		Move move;
		Restore restore;

		public List<DatabaseBackupFileModel> Files { get; set; }
		string pcTempPath;
		public string PCFilesPath
		{
			get
			{
				// Created on first read, and again whenever the folder has been removed, as a new
				// randomly named folder under the system temp path.
				if (string.IsNullOrWhiteSpace(this.pcTempPath) || !Directory.Exists(this.pcTempPath))
				{
					this.pcTempPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
					Directory.CreateDirectory(this.pcTempPath);
				}
				return this.pcTempPath;
			}
		}

		public bool RestoreCompleted { get; private set; }
		public bool RestoreCompletedSuccessfully { get; private set; }
		public bool RestoreFlesNotFound { get; private set; }
		public string RestoreMessage { get; private set; }

		public string SuccessMessage { get; set; }
		public string FailMessage { get; set; }
		public string FailMessageWithInfo { get; set; }
		public string FailMessageFilesNotFound { get; set; }
		public string FailMessageWrongForce { get; set; }

		public bool MoveCompleted { get; private set; }
		public bool MoveCompletedSuccessfully { get; private set; }
		public string MoveMessage { get; private set; }

		public string MoveSuccessMessage { get; set; }
		public string MoveFailMessage { get; set; }
		public string MoveFailMessageWithInfo { get; set; }
		public string MoveFailMessageWrongDestination { get; set; }

		~DatabaseBackupManager()
		{
			try
			{
				// Deletion errors are swallowed because an unhandled exception thrown from a
				// finalizer ends the process.
				if (Directory.Exists(this.pcTempPath)) Directory.Delete(this.pcTempPath, true);
			}
			catch (IOException) { }
			catch (UnauthorizedAccessException) { }
		}

		public void LoadFiles(string path, bool IsIncluded = false, string pattern = "*.bak")
		{
			// Every call replaces the list contents, and a missing folder leaves the list empty.
			if (this.Files == null)
				this.Files = new List<DatabaseBackupFileModel>();
			else
				this.Files.Clear();

			if (!Directory.Exists(path)) return;

			int priority = 1;

			foreach (var f in Directory.GetFiles(path, pattern))
			{
				this.Files.Add(new DatabaseBackupFileModel()
				{
					ID = f.GetHashCode(),
					Priority = priority++,
					Path = f,
					Included = IsIncluded,
					File = Path.GetFileNameWithoutExtension(f)
				});
			}
		}
		public bool Include(int id, bool val = true)
		{
			if (this.Files == null) return false;

			var item = this.Files.FirstOrDefault(x => x.ID == id);

			if (item == null) return false;

			item.Included = val;
			return true;
		}
		public bool Exclude(int id)
		{
			return this.Include(id, false);
		}
		public bool Move(int id, bool top)
		{
			if (this.Files == null) return false;

			var item = this.Files.FirstOrDefault(x => x.ID == id);

			if (item == null) return false;

			// Priorities start at 1 as set by LoadFiles, so the first item cannot move up. After
			// ExcludePC they may have gaps, so the way down is left to the neighbour lookup below.
			if (top && item.Priority == 1) return false;

			DatabaseBackupFileModel before;

			if (top)
			{
				// The nearest neighbour is taken, so gaps in priorities, for example after
				// ExcludePC, are skipped; with no neighbour nothing moves.
				before = this.Files.Where(x => x.Priority < item.Priority).OrderByDescending(x => x.Priority).FirstOrDefault();
				if (before == null) return false;

				int p = item.Priority;
				item.Priority = before.Priority;
				before.Priority = p;
			}
			else
			{
				// Moving down swaps with the nearest higher priority; the last item has none, so
				// the call returns false.
				before = this.Files.Where(x => x.Priority > item.Priority).OrderBy(x => x.Priority).FirstOrDefault();
				if (before == null) return false;

				int p = item.Priority;
				item.Priority = before.Priority;
				before.Priority = p;
			}

			// Files is re-sorted so that list order, which StartRestore follows, matches the
			// swapped priorities. With priorities 1, 3, 4 after an ExcludePC, moving the item with
			// 3 up gives it 1 and its neighbour 3.
			this.Files = this.Files.OrderBy(x => x.Priority).ToList();

			return true;
		}
		public bool ExcludePC(int id)
		{
			var item = this.Files.FirstOrDefault(x => x.ID == id);

			if (item == null) return false;
			try
			{
				// The file is deleted before the list entry is removed, so if the delete throws,
				// the entry stays and false is returned.
				File.Delete(item.Path);
				this.Files.Remove(item);
				return true;
			}
			catch
			{
				return false;
			}
		}

		public void InitRestore()
		{
			this.restore = new Restore();
			this.restore.RestoreError += this.RestoreRestorError;
			this.restore.RestoreCompleted += this.RestoreRestoreCompleted;
			this.restore.RestoreInProgress += this.RestoreRestoreInProgress;
			this.restore.RestoreFileNotFound += this.RestoreRestoreFileNotFound;
			this.restore.RestoreWrongForcePath += this.RestoreRestoreWrongForcePath;
			this.RestoreCompleted = false;
		}
		public void SetRestoreDatabase(string database)
		{
			// Until InitRestore has run, the setters and StartRestore return without doing
			// anything.
			if (this.restore == null) return;
			this.restore.DatabaseName = database;
		}
		public void SetRestoreForcepath(string forcepath)
		{
			if (this.restore == null) return;
			this.restore.ForcePath = forcepath ?? "";
		}
		public void StartRestore()
		{
			if (this.restore == null)
				return;

			// The LINQ query is lazy, so it reflects Files at the moment Restore enumerates it.
			this.restore.StartRestore(this.Files.Where(item => item.Included).Select(item => item.Path));
		}
		public List<string> GetDatabases()
		{
			return new List<string>();
		}

		public bool IsIncludedTariscope(List<string> list)
		{
			// Exact, case-sensitive name match.
			return list.FirstOrDefault(x => x == "Tariscope") != null;
		}
		public string GetRandomName(List<string> list)
		{
			// Returns the first entry; an empty list throws.
			if (list.Count == 0) throw new ArgumentException("Empty list with databases");
			return list[0];
		}
		public void InitMove()
		{
			this.MoveCompleted = false;
			this.move = new Move();
			this.move.MoveCompleted += this.MoveMoveCompleted;
			this.move.MoveError += this.MoveMoveError;
			this.move.MoveWrongDestination += this.MoveMoveWrongDestination;
			this.move.MoveInProgress += this.MoveMoveInProgress;
		}
		public void StartMove(string Database, string Destination)
		{
			// There is no null check, so calling this before InitMove throws a
			// NullReferenceException.
			this.move.StartMove(Database, Destination);
		}

		public Dictionary<string, string> GetDatabaseFiles(string name)
		{
			return new Dictionary<string, string>();
		}

		//restore events
		void RestoreRestorError(object sender, RestoreEventArg e)
		{
			// The success flag comes from the event rather than being forced to false, and the
			// worker's detail text follows FailMessageWithInfo.
			this.RestoreCompleted = true;
			this.RestoreCompletedSuccessfully = e.GetBooleanInfo();
			this.RestoreMessage = this.FailMessageWithInfo + ": " + e.GetStringInfo();
		}
		void RestoreRestoreCompleted(object sender, RestoreEventArg e)
		{
			this.RestoreCompleted = true;
			this.RestoreCompletedSuccessfully = e.GetBooleanInfo();
			// A null FailMessage becomes an empty string, while SuccessMessage is used exactly as
			// set.
			this.RestoreMessage = this.RestoreCompletedSuccessfully == false ? this.FailMessage ?? "" : this.SuccessMessage;
		}
		void RestoreRestoreInProgress(object sender, RestoreEventArg e)
		{
			// A progress event can itself report completion through its boolean, and its text
			// replaces RestoreMessage.
			this.RestoreCompleted = e.GetBooleanInfo();
			this.RestoreMessage = e.GetStringInfo();
		}
		void RestoreRestoreFileNotFound(object sender, RestoreEventArg e)
		{
			this.RestoreCompleted = true;
			this.RestoreCompletedSuccessfully = e.GetBooleanInfo();
			this.RestoreMessage = this.FailMessageFilesNotFound;
		}
		void RestoreRestoreWrongForcePath(object sender, RestoreEventArg e)
		{
			this.RestoreCompleted = true;
			this.RestoreCompletedSuccessfully = e.GetBooleanInfo();
			this.RestoreMessage = this.FailMessageWrongForce;
		}

		//move events
		void MoveMoveInProgress(object sender, MoveEventArg e)
		{
			// As with restore progress, the event's boolean and text overwrite the move status.
			this.MoveCompleted = e.GetBooleanInfo();
			this.MoveMessage = e.GetStringInfo();
		}
		void MoveMoveWrongDestination(object sender, MoveEventArg e)
		{
			this.MoveCompleted = true;
			this.MoveCompletedSuccessfully = e.GetBooleanInfo();
			this.MoveMessage = this.MoveFailMessageWrongDestination;
		}
		void MoveMoveError(object sender, MoveEventArg e)
		{
			this.MoveCompleted = true;
			this.MoveCompletedSuccessfully = e.GetBooleanInfo();
			this.MoveMessage = this.MoveFailMessageWithInfo + ": " + e.GetStringInfo();
		}
		void MoveMoveCompleted(object sender, MoveEventArg e)
		{
			this.MoveCompleted = true;
			this.MoveCompletedSuccessfully = e.GetBooleanInfo();
			// A null MoveFailMessage becomes an empty string, while MoveSuccessMessage is used
			// exactly as set.
			this.MoveMessage = this.MoveCompletedSuccessfully == false ? this.MoveFailMessage ?? "" : this.MoveSuccessMessage;
		}
	}
}
