/*
 * Builds and runs the call-record maintenance jobs: archiving records that match a filter to a
 * file, removing them, and restoring them from a file. GetArguments or GetArgumentsForRestore
 * builds an ArchiveThreadArgumentsModel. A Make method then creates the matching Maintenance
 * worker with the configured connection string and forwards its Progress and Complete callbacks to
 * this class's events, with this manager as sender. A Start method finally runs that worker's
 * Start on a separate task.
 */
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Linq;
using System.Threading.Tasks;
using Maintenance = QuataRo.Tariscope.Maintenance;
namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class DatabaseArchiveManager
	{

		/// <summary>
		/// Year, month and day as eight digits, then 24-hour time; used for every date literal in
		/// the filter text.
		/// </summary>
		static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";

		public event ArchiveCompleteEventHandler ArchiverComplete;
		public event ArchiveCompleteEventHandler DeleterComplete;
		public event ArchiveCompleteEventHandler RestorerComplete;

		public event ArchiveProgressEventHandler ArchiverProgress;
		public event ArchiveProgressEventHandler DeleterProgress;
		public event ArchiveProgressEventHandler RestorerProgress;

		public Maintenance.DataArchive Archiver { get; private set; }
		public Maintenance.DataRemove Deleter { get; private set; }
		public Maintenance.DataRestore Restorer { get; private set; }

		public string TempKey { get; set; }
		/// <summary>
		/// False after MakeArchiver and true after MakeDeleter; MakeRestorer leaves it unchanged.
		/// </summary>
		public bool DeleteAfter { get; private set; }
		public string ArchiveFilePath { get; private set; }

		public void MakeArchiver(ArchiveThreadArgumentsModel arg)
		{
			this.Archiver = new Maintenance.DataArchive()
			{
				ConnectionString = TariscopeSettings.Connection.ConnectionString,
				Filename = arg.Filename,
				FilterText = arg.FilterText
			};
			this.Archiver.Progress += (t, c) =>
			{
				this.ArchiverProgress?.Invoke(this, new ArchiveProgressEventArgsModel(t, c));
			};
			this.Archiver.Complete += (b, m) =>
			{
				this.ArchiverComplete?.Invoke(this, new ArchiveCompleteEventArgsModel(b, m));
			};
			this.DeleteAfter = false;
			this.ArchiveFilePath = arg.Filename;
		}
		public void MakeDeleter(ArchiveThreadArgumentsModel arg)
		{
			this.Deleter = new Maintenance.DataRemove()
			{
				ConnectionString = TariscopeSettings.Connection.ConnectionString,
				FilterText = arg.FilterText
			};
			this.Deleter.Progress += (t, c) =>
			 {
				 this.DeleterProgress?.Invoke(this, new ArchiveProgressEventArgsModel(t, c));
			 };
			Deleter.Complete += (b, m) =>
			 {
				 this.DeleterComplete?.Invoke(this, new ArchiveCompleteEventArgsModel(b, m));
			 };
			this.DeleteAfter = true;
		}
		public void MakeRestorer(ArchiveThreadArgumentsModel arg)
		{
			this.Restorer = new Maintenance.DataRestore()
			{
				ConnectionString = TariscopeSettings.Connection.ConnectionString,
				Filename = arg.Filename,
				RestorePBXID = arg.RestorePBXID,
				RestoreIgnoreIdentity = arg.RestoreIgnoreIdentity
			};
			this.Restorer.Progress += (t, c) =>
			{
				this.RestorerProgress?.Invoke(this, new ArchiveProgressEventArgsModel(t, c));
			};
			this.Restorer.Complete += (b, m) =>
			{
				this.RestorerComplete?.Invoke(this, new ArchiveCompleteEventArgsModel(b, m));
			};
		}

		/// <summary>
		/// Runs the Archiver of the passed instance, not of this one, so MakeArchiver must have
		/// been called on dam first; otherwise the task faults with a NullReferenceException.
		/// </summary>
		public Task<bool> StartArchiver(DatabaseArchiveManager dam)
		{
			return Task.Factory.StartNew(() => dam.Archiver.Start());
		}
		/// <summary>
		/// Same requirement as StartArchiver, with MakeDeleter called on dam first.
		/// </summary>
		public Task<bool> StartDeleter(DatabaseArchiveManager dam)
		{
			return Task.Factory.StartNew(() => dam.Deleter.Start());
		}
		public Task StartRestorer(DatabaseArchiveManager dam)
		{
			return Task.Factory.StartNew(() => dam.Restorer.Start());
		}
		public ArchiveThreadArgumentsModel GetArguments(bool Delete, string Devices, int PeriodType, DateTime? From, DateTime? To)
		{
			// Restore fields get neutral values and the output file is a fresh temp file name.
			return new ArchiveThreadArgumentsModel
			{
				RestoreIgnoreIdentity = false,
				RestorePBXID = 0,
				ArchiveRemoveCalls = Delete,
				FilterText = GetFilterString(Devices, PeriodType, From, To),
				Filename = Managers.TempPathManager.GetTempFileName()
			};
		}
		public ArchiveThreadArgumentsModel GetArgumentsForRestore(string FileName, int DeviceID, bool IgnoreIdentity)
		{
			return new ArchiveThreadArgumentsModel
			{
				Filename = FileName,
				RestorePBXID = DeviceID,
				RestoreIgnoreIdentity = IgnoreIdentity
			};
		}
		public string GetFilterString(string Devices, int PeriodType, DateTime? From, DateTime? To)
		{
			// Every filter starts with this device condition, whatever the PeriodType.
			string output = "PbxId IN (" + SanitizeIdList(Devices) + ")";
			// PeriodType 0 and any unlisted value add no date condition, 1 uses the previous
			// calendar month, and 2 uses whichever of From and To are given.
			switch (PeriodType)
			{
				case 0:
					break;

				case 1:
					DateTime dtNow = DateTime.Now;
					// Called in January, AddMonths(-1) lands in December and Year is taken from
					// lastMonth, so From falls in the previous year; From and To are both midnight
					// on the first of the month, and both bounds are inclusive.
					DateTime lastMonth = DateTime.Now.AddMonths(-1);
					From = new DateTime(lastMonth.Year, lastMonth.Month, 1);
					To = new DateTime(dtNow.Year, dtNow.Month, 1);

					output += " AND CallDateTime >= '" + From.Value.ToString(DateTimeISOFormat) + "' AND CallDateTime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
					break;

				case 2:
					// Either bound may be null, leaving that side of the range open; with both
					// null only the device condition remains.
					if (From != null)
						output += " AND CallDateTime >= '" + From.Value.ToString(DateTimeISOFormat) + "'";
					if (To != null)
						output += " AND CallDateTime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
					break;
			}
			return output;
		}

		static string SanitizeIdList(string ids)
		{
			if (string.IsNullOrWhiteSpace(ids)) return ids;
			// Keeps only trimmed entries that parse as long, so " 3, x ,5" becomes "3,5"; null or
			// blank input is returned unchanged.
			var parts = ids.Split(',').Select(x => x.Trim()).Where(x => long.TryParse(x, out _));
			return string.Join(",", parts);
		}
	}
}
