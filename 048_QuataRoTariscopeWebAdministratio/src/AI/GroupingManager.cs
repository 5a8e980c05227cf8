/*
 * Runs customer clustering in the background and manages the resulting groups stored in the
 * database. RunGroupingAll starts a BackgroundWorker that loads analysis and test data into a
 * segmentation engine, trains it, and saves a model for every cluster count from 2 up to the
 * maximum. Its status is published through IsCompleted, IsSuccess, Percentage and Message.
 * SaveGroups then takes the grouping for one chosen cluster count, clears the stored groups,
 * writes the new ones and totals each group's charges. The remaining methods clear, list, rename
 * and inspect stored groups, with each call creating its own data-access instance.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Engine = QuataRo.Tariscope.WebAdministration.AI.Engine;

namespace QuataRo.Tariscope.WebAdministration.Managers.AI
{
	public class GroupingManager
	{
		/// <summary>
		/// Set to true only in RunWorkerCompleted, after the DoWork handler has returned, whether
		/// the run succeeded or not.
		/// </summary>
		public bool IsCompleted { get; set; }
		public bool IsSuccess { get; set; }
		/// <summary>
		/// Holds the last value the worker reported. A run steps through 20, 40, 70 and 80, then
		/// adds 20 / MaxClusters for each saved model.
		/// </summary>
		public int Percentage { get; set; }
		public string Message { get; set; }

		/// <summary>
		/// Returns as soon as the worker starts, so results are available only through the status
		/// properties.
		/// </summary>
		public void RunGroupingAll(DateTime Begin, DateTime End, int MaxClusters)
		{
			// The status is reset before the worker starts so that readers do not see the previous
			// run's results.
			this.IsCompleted = false;
			this.IsSuccess = false;
			this.Percentage = 0;
			this.Message = string.Empty;

			BackgroundWorker worker = new BackgroundWorker() { WorkerReportsProgress = true };
			worker.DoWork += (s, e) =>
			{
				// The lambda captures End, so this reassignment changes the captured parameter.
				// Analysis data runs from Begin to one month before End, and the original End is
				// kept in actual for the test data. For example, End = 31 May gives analysis data
				// up to 30 April, and test data is loaded with 31 May as both bounds.
				var actual = End;
				End = End.AddMonths(-1);

				BackgroundWorker worker = s as BackgroundWorker;

				Message = Resource.Preset;
				try
				{
					Engine.SegmentationEngine seg = new Engine.SegmentationEngine(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString, QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Paths.Microservices, true);
					worker.ReportProgress(20);
					Message = Resource.AnalizationDataLoading;
					worker.ReportProgress(40);
					seg.LoadData(DataType.Predict, Begin, End);
					Message = Resource.TestDataLoading;
					worker.ReportProgress(70);
					seg.LoadData(DataType.Test, actual, actual);
					Message = Resource.DataAnalysis;
					worker.ReportProgress(80);
					// Trains once with the maximum cluster count. The loop below then builds and
					// saves a clustering for each count from 2 to MaxClusters.
					seg.TrainModel(MaxClusters);
					// Integer division spreads the remaining 20 percent across the loop.
					// MaxClusters = 5 gives 4 per step, and the four passes for i = 2..5 end at
					// 96. If MaxClusters is 0 and the calls above return, this division throws and
					// the catch reports the error.
					var percentage = 20 / MaxClusters;
					var current = 80;
					Message = Resource.GeneratingGroups;
					for (int i = 2; i <= MaxClusters; i++)
					{
						seg.CreateCustomerClusters(i);
						seg.SaveModel(i);
						current += percentage;
						worker.ReportProgress(current);
					}
					// Reached only when every step above finished without throwing.
					this.IsSuccess = true;
				}
				catch (Exception ex)
				{
					// Any exception ends the run. Its text replaces the status message, and
					// IsSuccess stays false.
					Message = ex.Message;
					this.IsSuccess = false;
				}
			};
			// ReportProgress raises this event, so Percentage is updated here rather than inside
			// DoWork.
			worker.ProgressChanged += (s, e) =>
			{
				this.Percentage = e.ProgressPercentage;
			};
			worker.RunWorkerCompleted += (s, e) =>
			{
				this.IsCompleted = true;
			};
			worker.RunWorkerAsync();
		}

		/// <summary>
		/// Creates an engine with an empty connection string and returns the plot map it provides,
		/// keyed by integer.
		/// </summary>
		public Dictionary<int, string> GetPlots()
		{
			Engine.SegmentationEngine seg = new Engine.SegmentationEngine("", QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Paths.Microservices, false);
			return seg.GetPlots();
		}

		public void SaveGroups(int NumberOfClusters, DateTime From, DateTime To)
		{
			Engine.SegmentationEngine seg = new Engine.SegmentationEngine("", QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Paths.Microservices, false);
			// Each item maps an abonent ID (Key) to that abonent's cluster index (Value).
			var items = seg.GetGroupedAbonents(NumberOfClusters);

			using (var connection = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection()) 
			{
				// The chosen cluster count is stored as the AIGROUPINDEX property, and all
				// existing groups are cleared before new ones are written.
				QuataRo.Tariscope.DAL.Properties.SetProperty(connection, "AIGROUPINDEX", NumberOfClusters.ToString(), "AIGROUPINDEX");
				using var groups = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
				groups.ClearGroups();
			}

			// Creates one stored group for each distinct cluster index.
			foreach (var item in items.GroupBy(i => i.Value))
			{		
				using (var connection = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
				{	
					using var dal = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
					SmartGroup group = new SmartGroup() { Name = "", GroupIndex = item.Key };
					// The group is saved first to obtain the ID that AddAbonentToGroup needs. It
					// is saved again below once Charges is known.
					group.ID = dal.Save(group);

					var charges  =QuataRo.Tariscope.DAL.Accounts.Instance(connection);
					// sum accumulates over every abonent in the group, so Charges holds the group
					// total rather than a per-abonent value.
					decimal sum = 0;
					foreach (var record in item)
					{
						// Months are walked from the first day of From's month to the first day of
						// To's month, inclusive. From = 15 Jan and To = 3 Mar sums January,
						// February and March. If To's month comes before From's month, no month is
						// summed.
						var m = new DateTime(From.Year, From.Month, 1);
						while (m <= new DateTime(To.Year, To.Month, 1))
						{
							var charge = charges.GetAccountSummary(record.Key, m);
							sum += charge.MonthCharge;
							m = m.AddMonths(1);
						}
						dal.AddAbonentToGroup(group.ID, record.Key);
					}
					group.Charges = sum;
					dal.Save(group);
				}
			}
		}

		public void ClearGrouping() 
		{
			using var groups = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
			groups.ClearGroups();
		}

		public List<SmartGroup> LoadGroups()
		{
			using var groups = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
			return groups.Load();
		}

		/// <summary>
		/// Loads a group's abonents and fills each PrevCharge from the account summary for the
		/// month before now.
		/// </summary>
		public List<GroupedAbonent> LoadAbonentsForGroup(int GroupId)
		{
			using var groups = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
			using (var connection = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
			{
				var rec = groups.LoadAbonents(GroupId);
				var charges = QuataRo.Tariscope.DAL.Accounts.Instance(connection);
				// Unlike in SaveGroups, this date is not moved to the first of the month. It is
				// passed on as the current time minus one month.
				var current = DateTime.Now.AddMonths(-1);
				foreach (var abonent in rec)
				{
					var charge = charges.GetAccountSummary(abonent.ID, current);
					abonent.PrevCharge = charge.MonthCharge;
				}
				return rec;
			}
		}

		/// <summary>
		/// Renames a group and returns its GroupIndex. Returns -1 when Details yields a group whose
		/// ID is 0 or less.
		/// </summary>
		public int RenameGroup(int GroupId, string NewName)
		{
			using var groups = SmartGroups.Instance(QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.ConnectionString);
			var group = groups.Details(GroupId);
			if (group.ID > 0)
			{
				group.Name = NewName;
				groups.Save(group);
				return group.GroupIndex;
			}
			return -1;
		}
	}
}
