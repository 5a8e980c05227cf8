/*
 * Stores provider-detalization view definitions as JSON files under the root views folder, and
 * builds per-provider call totals from the Calls table. New views go into a folder named after the
 * owner. Updates and loads go through BuildViewName, which maps the owner type to a folder and
 * adds the group subfolder. Any name clash gets a free numbered name from IndexedFilename instead
 * of being overwritten. GetResult takes a period clause from GetSQLForPeriod and runs one grouped
 * query per provider and direction. It pads call types that are missing, converts units and
 * computes the summary lines.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;
using System;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers
{
	public class ProviderViewsManager
	{
		/// <summary>
		/// Pattern for the date literals written straight into the SQL text in GetSQLForPeriod;
		/// times are in 24-hour form.
		/// </summary>
		const string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";
		/// <summary>
		/// {0} takes the provider ID and {1} the optional period clause, which is already prefixed
		/// with "and " or left empty. Each returned row holds one CallType with its call count,
		/// total seconds and total cost.
		/// </summary>
		const string SQL_QUERY = @"select CallType, Count(ID) as [Count], Sum(CallSeconds) as Duration, Sum(Cost) as [Money] from Calls
                                   where ProviderID = {0} {1}
                                   group by CallType";
		public bool CreateNewView(ProviderDetalizationView model, string Name, string OwnerName)
		{
			try
			{
				// Unlike BuildViewName, this path uses OwnerName directly and adds no group
				// subfolder.
				var path = Path.Combine(TariscopeSettings.RootViewsPath, OwnerName, Name);

				path += ((ViewTypeModel.ProviderDetalization)).GetFileExtension(true);


				// An existing view is never overwritten here; the first free name among Name1,
				// Name2 and so on is used instead.
				if (File.Exists(path))
				{
					path = IndexedFilename(Path.Combine(TariscopeSettings.RootViewsPath, OwnerName, Name),
						((ViewTypeModel.ProviderDetalization)).GetFileExtension(false));
				};

				// Serialization or I/O errors, for example a missing owner folder, fall into the
				// catch and produce false.
				File.WriteAllText(path, JsonConvert.SerializeObject(model));

				return true;
			}
			catch (Exception ex)
			{
				Logger.Exception(ex);
			}

			return false;
		}


		public bool UpdateView(ProviderDetalizationView model, string OldName, string NewName, ViewOwnerModel OwnerType, string OwnerName, string Group)
		{
			try
			{
				// The old and new paths share the same owner and group, so an update can rename a
				// view but cannot move it to another folder.
				var oldPath = BuildViewName(OldName, OwnerType, OwnerName, Group, true);
				var json = JsonConvert.SerializeObject(model);

				var path = BuildViewName(NewName, OwnerType, OwnerName, Group, true);


				// Saving under an unchanged name overwrites the file in place. Renaming onto
				// another existing view takes a numbered name instead.
				if (File.Exists(path) && path != oldPath)
				{
					path = IndexedFilename(BuildViewName(NewName, OwnerType, OwnerName, Group, false),
						((ViewTypeModel.ProviderDetalization)).GetFileExtension(false));
				};

				// The new file is written before the old one is deleted, so a failed write leaves
				// the old view in place.
				File.WriteAllText(path, json);

				// The delete runs only on a rename. When the paths are equal, deleting would
				// remove the file that was just written.
				if (path != oldPath)
				{
					File.Delete(oldPath);
				}

				return true;
			}
			catch (Exception ex)
			{
				Logger.Exception(ex);
			}

			return false;
		}

		public ProviderDetalizationView Load(string Name, ViewOwnerModel OwnerType, string OwnerName, string Group)
		{
			try
			{
				var path = BuildViewName(Name, OwnerType, OwnerName, Group, true);

				// A missing file or unreadable JSON is logged, and the caller then gets an empty
				// view rather than null.
				return JsonConvert.DeserializeObject<ProviderDetalizationView>(File.ReadAllText(path));
			}
			catch (Exception ex)
			{
				Logger.Exception(ex);
			}

			return new ProviderDetalizationView();
		}

		/// <summary>
		/// The counter starts at 1, so stub "View" with extension "x" tries View1.x, then View2.x,
		/// and returns the first path with no file.
		/// </summary>
		public string IndexedFilename(string stub, string extension)
		{
			var i = 0;
			string result = null;
			do
			{
				i++;
				result = $"{stub}{i}.{extension}";
			}
			while (File.Exists(result));

			return result;

		}

		/// <summary>
		/// Each provider yields one ProviderDetailsModel. Incoming and outgoing rows are each
		/// filled only when the view enables that direction.
		/// </summary>
		public ProviderDetalizationViewDisplayResult GetResult(ProviderDetalizationView view)
		{
			var result = new ProviderDetalizationViewDisplayResult
			{
				Model = view,
				View = new Models.Providers.ProviderDetalizationViewResult()
			};

			var SQLforPeriod = GetSQLForPeriod(view);

			// The prefix lets the clause follow the ProviderID condition; when there is no filter,
			// {1} stays empty.
			if (!string.IsNullOrWhiteSpace(SQLforPeriod))
			{
				SQLforPeriod = @"and " + SQLforPeriod;
			}

			// All the queries share one connection. Each reader is disposed before the next
			// command runs on it.
			using (var sqlConnection = TariscopeSettings.Connection.GetConnection())
			{
				var dal = CallProviders.Instance(sqlConnection);

				#region SQL execute
				foreach (var provider in view.Providers)
				{
					// Incoming and outgoing calls are stored under separate provider IDs, and both
					// come from these details.
					var providerObj = dal.Details(provider.ProviderID);

					var resultObj = new ProviderDetailsModel
					{
						ProviderName = providerObj.Name,
						IncludeSummaryLine = provider.IncludeSummaryLine
					};

					if (view.IncludeIncoming)
					{
						using (SqlCommand cmd = MSSQL.NewQuery(sqlConnection, string.Format(SQL_QUERY, providerObj.IncomingProviderID, SQLforPeriod)))
						using (SqlDataReader rs = cmd.ExecuteReader())
						{
							while (rs.Read())
							{
								var row = new ProviderCallsResultModel(rs);

								// Call types the view did not select are dropped from the grouped
								// results.
								if (provider.CallTypes.Contains(row.CallType))
								{
									resultObj.IncomingRows.Add(row);
								}
							}
						}

						// Every selected call type gets a row even without calls. With selected
						// types A and B, where the query returns only A, a row for B is added with
						// only CallType set.
						foreach (var ct in provider.CallTypes)
						{
							if (resultObj.IncomingRows.FirstOrDefault(x => x.CallType == ct) is null)
							{
								resultObj.IncomingRows.Add(new ProviderCallsResultModel
								{
									CallType = ct,
								});
							}
						}

					}


					if (view.IncludeOutgoing)
					{
						using (SqlCommand cmd = MSSQL.NewQuery(sqlConnection, string.Format(SQL_QUERY, providerObj.OutgoingProviderID, SQLforPeriod)))
						using (SqlDataReader rs = cmd.ExecuteReader())
						{
							while (rs.Read())
							{
								var row = new ProviderCallsResultModel(rs);

								if (provider.CallTypes.Contains(row.CallType))
								{
									resultObj.OutgoingRows.Add(row);
								}
							}
						}

						foreach (var ct in provider.CallTypes)
						{
							if (resultObj.OutgoingRows.FirstOrDefault(x => x.CallType == ct) is null)
							{
								resultObj.OutgoingRows.Add(new ProviderCallsResultModel
								{
									CallType = ct,
								});
							}
						}
					}
					

					// Units are converted after both directions are filled, and before the
					// per-provider summary lines are computed.
					resultObj.ConvertDuration(view.DurationDisplayType);
					resultObj.ConvertMoney(view.MoneyDisplayType);

					resultObj.CalculateSummaryLines();

					result.View.Add(resultObj);
				}


				#endregion
			}

			// The overall summary is computed only after every provider has been added.
			result.View.CalculateSummaryLines();

			return result;
		}

		private string GetSQLForPeriod(ProviderDetalizationView view)
		{
			// Relative periods leave the bounds to database functions called with GETDATE(), so
			// the server clock decides. The letter picks day, week, month or year, offset 0 means
			// the current interval and -1 the previous one.
			switch (view.Period)
			{
				case CallsViewPeriod.NoFilter:
					return string.Empty;

				case CallsViewPeriod.Today:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'d',0) AND dbo.DateToInterval(GETDATE(),'d',0)";

				case CallsViewPeriod.Yesterday:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'d',-1) AND dbo.DateToInterval(GETDATE(),'d',-1)";

				case CallsViewPeriod.ThisWeek:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'w',0) AND dbo.DateToInterval(GETDATE(),'w',0)";

				case CallsViewPeriod.LastWeek:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'w',-1) AND dbo.DateToInterval(GETDATE(),'w',-1)";

				case CallsViewPeriod.ThisMonth:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'m',0) AND dbo.DateToInterval(GETDATE(),'m',0)";

				case CallsViewPeriod.LastMonth:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'m',-1) AND dbo.DateToInterval(GETDATE(),'m',-1)";

				case CallsViewPeriod.ThisYear:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'y',0) AND dbo.DateToInterval(GETDATE(),'y',0)";

				case CallsViewPeriod.LastYear:
					return @"CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'y',-1) AND dbo.DateToInterval(GETDATE(),'y',-1)";

				case CallsViewPeriod.SelectedMonth:
					// The end is the last day of the month at 23:59:59; for month 2 of a leap year
					// DaysInMonth gives 29. Invalid YearNumber or MonthNumber values make the
					// DateTime constructor throw, and this method does not catch that.
					var monthDate = new DateTime(view.YearNumber, view.MonthNumber, 1);
					var monthEndDate = new DateTime(monthDate.Year, monthDate.Month, DateTime.DaysInMonth(monthDate.Year, monthDate.Month), 23, 59, 59);
					return @"CallDateTime BETWEEN '" + monthDate.ToString(DateTimeISOFormat) + "' AND '" + monthEndDate.ToString(DateTimeISOFormat) + "'";

				case CallsViewPeriod.SelectedYear:
					var yearDate = new DateTime(view.YearNumber, 1, 1);
					var yearEndDate = new DateTime(view.YearNumber, 12, 31, 23, 59, 59);
					return @"CallDateTime BETWEEN '" + yearDate.ToString(DateTimeISOFormat) + "' AND '" + yearEndDate.ToString(DateTimeISOFormat) + "'";

				case CallsViewPeriod.Custom:
					// The two enable flags choose the bounds: neither gives no filter, one gives
					// an open-ended comparison, and both give an inclusive BETWEEN.
					if(view.PeriodFromEnable == false && view.PeriodToEnable == false)
					{
						return @"";
					}
					
					if (view.PeriodFromEnable == true && view.PeriodToEnable == false)
					{
						return @"CallDateTime >= '" + view.From.ToString(DateTimeISOFormat) + "'";
					}

					if (view.PeriodFromEnable == false && view.PeriodToEnable == true)
					{
						return @"CallDateTime <= '" + view.To.ToString(DateTimeISOFormat) + "'";
					}

					return @"CallDateTime BETWEEN '" + view.From.ToString(DateTimeISOFormat) + "' AND '" + view.To.ToString(DateTimeISOFormat) + "'";
			}

			// Any period value without a case here means no filter.
			return string.Empty;
		}

		/// <summary>
		/// QuataRo and Share owners map to fixed folder names, while Other and any unlisted value
		/// use OwnerName. A null group becomes "", which Path.Combine skips, so no subfolder is
		/// added.
		/// </summary>
		private string BuildViewName(string Name, ViewOwnerModel OwnerType, string OwnerName, string Group, bool IncludeExtensions)
		{
			var owner = "";

			switch (OwnerType)
			{
				case ViewOwnerModel.QuataRo:
					owner = "Standard";
					break;

				case ViewOwnerModel.Share:
					owner = "Shared";
					break;

				case ViewOwnerModel.Other:
				default:
					owner = OwnerName;
					break;
			}

			// Without the extension the result is the bare stub that IndexedFilename expects.
			return Path.Combine(TariscopeSettings.RootViewsPath, owner, Group ?? "", Name + (IncludeExtensions ? ((ViewTypeModel.ProviderDetalization)).GetFileExtension(true) : ""));
		}
	}
}
