/*
 * Turns saved call views and selected routes into chart data: counts of calls per sub-interval of
 * a chosen period, such as the seconds of a minute, the hours of a day, the days of a week or
 * month, or the months of a year. GetSources resolves view paths to SQL filters and route ids to
 * routes. GetDataFor sets the point count for the period, and GetData then loads calls for the
 * whole aligned period for each source, buckets them by start time and builds shared x-axis
 * labels. All sources share one interleaved key space, so each run of consecutive keys, one per
 * source, carries the same tick label. GetPeriodBegin and GetPeriodEnd align any moment to its
 * enclosing period, and GetNextBegin and GetPrevBegin use them for paging.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models.Chart;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class TrafficCalcManager
	{
		/// <summary>
		/// Matches any call that overlaps the interval: it starts inside it, ends inside it, or is
		/// already running at its start. {0} and {1} take the interval bounds formatted with
		/// DateTimeISOFormat.
		/// </summary>
		private const string SQL_WHERE_SQRIPT = "((CallDateTime BETWEEN '{0}' AND '{1}') OR (EndDateTime BETWEEN '{0}' AND '{1}') OR ( '{0}' BETWEEN CallDateTime AND EndDateTime ))";

		/// <summary>
		/// SQL Server reads the unseparated yyyyMMdd form the same way whatever the session's
		/// language or date format, so the literals in the WHERE clause parse consistently.
		/// </summary>
		public static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";

		/// <summary>
		/// GetData indexes this array by the integer value of ChartPeriodEnum, so the order here
		/// has to follow the enum's numeric order.
		/// </summary>
		public string[] PeriodName = new string[] { "One minute", "One hour", "One day", "One week", "One month", "One year" };

		/// <summary>
		/// Returns calls with a nonzero duration that overlap Period, narrowed by the view's SQL
		/// filter and the trunk filter and ordered by start time. Rows then pass through
		/// IsNotRight, so a row the SQL overlap test admits can still be dropped here.
		/// </summary>
		public async Task<List<ChartTimePeriodModel>> GetCalls(ChartTimePeriodModel Period, String ViewSql, String TrunksSql, ChartPeriodEnum ChartPeriod)
		{
			// Формируем SQL выражение 
			String where = String.Format(SQL_WHERE_SQRIPT, Period.Begin.ToString(DateTimeISOFormat), Period.End.ToString(DateTimeISOFormat));
			// Each extra fragment is wrapped in parentheses so that an OR inside it binds only
			// within its own group and cannot undo the date condition.
			if (!string.IsNullOrWhiteSpace(ViewSql))
				where = where + " AND (" + ViewSql + ")";
			if (!string.IsNullOrWhiteSpace(TrunksSql))
			{
				if (!String.IsNullOrWhiteSpace(where))
					where = "(" + where + ") AND " + "(" + TrunksSql + ")";
				else
					where = TrunksSql;
			}
			List<ChartTimePeriodModel> calls = new List<ChartTimePeriodModel>();
			using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
			{
				// CALLSECONDS > 0 leaves out calls with no duration.
				string sql = "SELECT CallDateTime, EndDateTime FROM dbo.viCalls WHERE " + where + " AND CALLSECONDS > 0 ORDER BY CallDateTime";
				using (SqlCommand cmd = new CallItems(cn).GetCommand(sql))
				{
					using (SqlDataReader r = await cmd.ExecuteReaderAsync(CommandBehavior.Default))
					{
						while (r.Read())
						{
							var from = r.GetDateTime(0);
							var to = r.GetDateTime(1);
							// On a minute chart only calls starting after the period end are
							// dropped. For every other period a call must lie entirely within
							// [Begin, End], so calls crossing either edge are discarded even
							// though the SQL overlap test returned them.
							if (IsNotRight(from, Period.Begin, to, Period.End, ChartPeriod))
								continue;
							else
								calls.Add(new ChartTimePeriodModel(from, to));
						}
					}
				}
			}
			return calls;
		}

		/// <summary>
		/// Counts calls per slot by start time, keyed by chart position. The loop starts at
		/// ViewNumber and steps by Settings.Views, so sources share one key space. If
		/// Settings.Views is 2 and TotalPoints is 48 (a day chart with two sources), view 1 gets
		/// keys 1,3,…,47 and view 2 gets 2,4,…,48, one hour per key.
		/// </summary>
		public Dictionary<int, int> GetPoints(List<ChartTimePeriodModel> Calls, ChartPeriodSettingsModel Settings, int ViewNumber)
		{
			Dictionary<int, int> result = new Dictionary<int, int>();
			DateTime begin = this.GetPeriodBegin(Settings.Begin, Settings.Period);
			for (int i = ViewNumber; i < Settings.TotalPoints + 1; i = i + Settings.Views)
			{
				// GetBegin and GetEnd give slot bounds one unit finer than the period. On a day
				// chart starting at 00:00:00 the first slot is 00:00:00–00:59:59, and GetIncrement
				// then moves begin to 01:00:00.
				var beginPeriod = this.GetBegin(begin, Settings.Period);
				var endPeriod = this.GetEnd(begin, Settings.Period);
				// A call is counted only in the slot that holds its start, so a long call adds to
				// one point. Each slot scans the whole call list.
				int count = Calls.Count(item => item.Begin >= beginPeriod && item.Begin <= endPeriod);
				result.Add(i, count);
				begin = this.GetIncrement(begin, Settings.Period);
			}
			return result;
		}

		/// <summary>
		/// Picks the builder for the period; Year and any unlisted enum value both produce a year
		/// chart.
		/// </summary>
		public async Task<ChartDataModel> GetDataFor(DateTime Begin, ChartDataSourceCollectorModel Source, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return await this.GetDataForMinute(Begin, Source);
				case ChartPeriodEnum.Hour:
					return await this.GetDataForHour(Begin, Source);
				case ChartPeriodEnum.Day:
					return await this.GetDataForDay(Begin, Source);
				case ChartPeriodEnum.Week:
					return await this.GetDataForWeek(Begin, Source);
				case ChartPeriodEnum.Month:
					return await this.GetDataForMonth(Begin, Source);
				case ChartPeriodEnum.Year:
				default:
					return await this.GetDataForYear(Begin, Source);
			}
		}

		/// <summary>
		/// A year chart has one point per month. TotalPoints multiplies the per-period point count
		/// by the number of sources, so each source gets its own interleaved key for every point.
		/// </summary>
		public async Task<ChartDataModel> GetDataForYear(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Year,
					PointsInPeriod = 12,
					TotalPoints = 12 * Source.Sources.Count
				},
				Source);
		}

		/// <summary>
		/// The day count comes from the month of Begin, so a 30-day month with three sources gives
		/// 90 points.
		/// </summary>
		public async Task<ChartDataModel> GetDataForMonth(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Month,
					PointsInPeriod = DateTime.DaysInMonth(Begin.Year, Begin.Month),
					TotalPoints = DateTime.DaysInMonth( Begin.Year, Begin.Month) * Source.Sources.Count
				},
				Source);
		}

		/// <summary>
		/// Seven points, one per day starting from the Monday of Begin's week.
		/// </summary>
		public async Task<ChartDataModel> GetDataForWeek(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Week,
					PointsInPeriod = 7,
					TotalPoints = 7 * Source.Sources.Count
				},
				Source);
		}

		/// <summary>
		/// Twenty-four points, one per hour of the day.
		/// </summary>
		public async Task<ChartDataModel> GetDataForDay(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Day,
					PointsInPeriod = 24,
					TotalPoints = 24 * Source.Sources.Count
				},
				Source);
		}

		/// <summary>
		/// Sixty points, one per minute of the hour.
		/// </summary>
		public async Task<ChartDataModel> GetDataForHour(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Hour,
					PointsInPeriod = 60,
					TotalPoints = 60 * Source.Sources.Count
				},
				Source);
		}



		/// <summary>
		/// Sixty points, one per second of the minute.
		/// </summary>
		public async Task<ChartDataModel> GetDataForMinute(DateTime Begin, ChartDataSourceCollectorModel Source)
		{
			return await this.GetData(
				new ChartPeriodSettingsModel()
				{
					Begin = Begin,
					Period = ChartPeriodEnum.Minute,
					PointsInPeriod = 60,
					TotalPoints = 60 * Source.Sources.Count
				},
				Source);
		}

		/// <summary>
		/// Parses a view path split on '/'. With two parts, a first part of exactly "Standart"
		/// gives a built-in view, "Shared" gives a shared view, and any other text is taken as the
		/// owner name. Three parts read as owner/group/name. Any other part count, such as
		/// "a/b/c/d", returns null. The comparisons are case-sensitive.
		/// </summary>
		public ViewModel GetView(String path)
		{
			String[] pathElements = path.Split('/');
			int count = pathElements.Count();
			if (count == 2) {

				if (pathElements[0] == "Standart")
				{
					return new ViewModel()
					{
						ViewType = ViewTypeModel.Calls,
						OwnerType = ViewOwnerModel.QuataRo,
						Name = pathElements[1]
					};
				}
				else if (pathElements[0] == "Shared")
				{
					return new ViewModel()
					{
						ViewType = ViewTypeModel.Calls,
						OwnerType = ViewOwnerModel.Share,
						Name = pathElements[1]
					};
				}
				else
				{
					return new ViewModel()
					{
						ViewType = ViewTypeModel.Calls,
						OwnerType = ViewOwnerModel.Your,
						OwnerName = pathElements[0],
						Name = pathElements[1]
					};
				}
			}
			else if (count == 3)
			{
				return new ViewModel()
				{
					ViewType = ViewTypeModel.Calls,
					OwnerType = ViewOwnerModel.Your,
					OwnerName = pathElements[0],
					Group = pathElements[1],
					Name = pathElements[2]
				};
			}
			return null;
		}

		/// <summary>
		/// Resolves route ids through GetRoutes and turns each view path into a named source
		/// carrying its SQL filter. Paths that GetView cannot parse are skipped without notice, so
		/// Sources may hold fewer entries than Views, and the chart's point totals follow the
		/// number that remain.
		/// </summary>
		public ChartDataSourceCollectorModel GetSources(List<String> Views, List<int> Routes)
		{
			ChartDataSourceCollectorModel result = new ChartDataSourceCollectorModel()
			{ 
				Routes = this.GetRoutes(Routes)
			};
			List<ViewModel> views = new List<ViewModel>();
			foreach (String item in Views)
				if (this.GetView(item) is ViewModel view)
					views.Add(view);
			TariscopeViewsManager tifm = new TariscopeViewsManager();
			foreach (ViewModel item in views) 
			{
				result.Sources.Add(new ChartDataSourceModel()
				{
					Name = item.Name,
					SQL = tifm.GetSQLFilter(item)
				});
			}
			return result;
		}

		/// <summary>
		/// GetPeriodEnd stops at second 59 of the last unit, so adding one second lands on the
		/// first instant of the next period. On a day chart, 10:15 ends at 23:59:59 and the next
		/// begin is 00:00:00 of the following day.
		/// </summary>
		public DateTime GetNextBegin(DateTime Begin, ChartPeriodEnum Period)
		{
			DateTime currentBegin = GetPeriodBegin(Begin, Period);
			DateTime currentEnd = GetPeriodEnd(currentBegin, Period);
			return currentEnd.AddSeconds(1);
		}

		/// <summary>
		/// Stepping one second back from the aligned start lands inside the previous period, which
		/// is then aligned again. For a month, the 1st at 00:00:00 becomes the last day of the
		/// prior month at 23:59:59 and then the 1st of that month.
		/// </summary>
		public DateTime GetPrevBegin(DateTime Begin, ChartPeriodEnum Period)
		{
			DateTime currentBegin = GetPeriodBegin(Begin, Period);
			return GetPeriodBegin(currentBegin.AddSeconds(-1), Period);
		}

		/// <summary>
		/// Truncates a moment to the start of the minute, hour, day, Monday-based week, month or
		/// year that contains it; milliseconds are dropped in every case.
		/// </summary>
		public DateTime GetPeriodBegin(DateTime Initial, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, 0);
				case ChartPeriodEnum.Hour:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, 0, 0);
				case ChartPeriodEnum.Day:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, 0,0, 0);
				case ChartPeriodEnum.Week:
					// DayOfWeek numbers Sunday as 0, so (7 + day - 1) % 7 gives the days since
					// Monday: Sunday steps back 6 days and Wednesday 2. The next line rebuilds the
					// date at midnight, which also strips the time when Initial is already a
					// Monday.
					DateTime d = (Initial.DayOfWeek == DayOfWeek.Monday ? Initial : Initial.AddDays(-1*((7+(((int)Initial.DayOfWeek)-1))%7)).Date);
					return new DateTime(d.Year, d.Month, d.Day, 0, 0, 0);
				case ChartPeriodEnum.Month:
					return new DateTime(Initial.Year, Initial.Month, 1, 0, 0, 0);
				case ChartPeriodEnum.Year:
					return new DateTime(Initial.Year, 1, 1, 0, 0, 0);
				default:
					return Initial;
			}
		}

		/// <summary>
		/// Gives the last whole second of the period that holds Initial, using the same
		/// Monday-based week as GetPeriodBegin, so a week ends Sunday 23:59:59. Month ends use
		/// DaysInMonth, which handles February in leap years.
		/// </summary>
		public DateTime GetPeriodEnd(DateTime Initial, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, 59);
				case ChartPeriodEnum.Hour:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, 59, 59);
				case ChartPeriodEnum.Day:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, 23, 59, 59);
				case ChartPeriodEnum.Week:
					DateTime d = (Initial.DayOfWeek == DayOfWeek.Monday ? Initial : Initial.AddDays(-1 * ((7 + (((int)Initial.DayOfWeek) - 1)) % 7)).Date);
					d = d.AddDays(6);
					return new DateTime(d.Year, d.Month, d.Day, 23, 59, 59);
				case ChartPeriodEnum.Month:
					return new DateTime(Initial.Year, Initial.Month, DateTime.DaysInMonth(Initial.Year, Initial.Month), 23, 59, 59);
				case ChartPeriodEnum.Year:
					return new DateTime(Initial.Year, 12, 31, 23, 59, 59);
				default:
					return Initial;
			}
		}

		/// <summary>
		/// Opens a connection only for the lookup and resolves each id through Details in input
		/// order; duplicate ids give duplicate entries.
		/// </summary>
		public List<Route> GetRoutes(List<int> routes)
		{
			List<Route> result = new List<Route>();
			using (var conn = TariscopeSettings.Connection.GetConnection())
			{
				Routes allRoutes = Routes.Instance(conn);
				foreach (var path in routes)
					result.Add(allRoutes.Details(path));
			}
			return result;
		}

		/// <summary>
		/// Builds one chart: a header with the period text, its name, a mask number and, for a
		/// month, the localized month name, then one series per source numbered from 1, and the
		/// shared x-axis labels. Each source runs its own query over the same aligned period and
		/// the same trunk filter, which is rebuilt for every source.
		/// </summary>
		private async Task<ChartDataModel> GetData(ChartPeriodSettingsModel settings, ChartDataSourceCollectorModel Source)
		{
			ChartDataModel cdm = new ChartDataModel();
			DateTime begin = GetPeriodBegin(settings.Begin, settings.Period);
			// Both bounds use the current culture's default DateTime pattern.
			cdm.Period = String.Format("{0} - {1}", begin, GetPeriodEnd(begin, settings.Period));
			cdm.PeriodName = this.PeriodName[(int)settings.Period];
			cdm.MaskNum = (int)settings.Period;
			if (settings.Period == ChartPeriodEnum.Month)
			{
				cdm.AdditionalData = begin.ToString("MMMM", CultureInfo.CurrentUICulture);
			}
			int viewIndex = 1;
			foreach (ChartDataSourceModel view in Source.Sources)
			{
				ChartViewModel cvm = new ChartViewModel(settings.TotalPoints) { Number = viewIndex, Name = view.Name };
				var calls = await this.GetCalls(this.GetPeriodForCalls(settings), view.SQL, this.GetTrunksFilter(Source.Routes), settings.Period);
				cvm.Data = this.GetPoints(calls, settings, viewIndex);
				cdm.Views.Add(cvm);
				viewIndex++;
			}
			cdm.Ticks = this.GetTicks(settings, Source.Sources.Count);
			return cdm;
		}

		/// <summary>
		/// Unknown periods get an empty label set.
		/// </summary>
		private Dictionary<int, string> GetTicks(ChartPeriodSettingsModel settings, int Views)
		{
			switch (settings.Period)
			{
				case ChartPeriodEnum.Minute:
					return GetTicksForMinute(settings.Begin, settings.TotalPoints, Views);
				case ChartPeriodEnum.Hour:
					return GetTicksForHour(settings.Begin, settings.TotalPoints, Views);
				case ChartPeriodEnum.Day:
					return GetTicksForDay(settings.Begin, settings.TotalPoints, Views);
				case ChartPeriodEnum.Week:
					return GetTicksForWeek(settings.Begin, settings.TotalPoints, Views);
				case ChartPeriodEnum.Month:
					return GetTicksForMonth(settings.Begin, settings.TotalPoints, Views);
				case ChartPeriodEnum.Year:
					return GetTicksForYears(settings.Begin, settings.TotalPoints, Views);
				default:
					return new Dictionary<int, string>();
			}
		}

		/// <summary>
		/// Start of a slot one unit finer than Period: the second for a minute chart, the minute
		/// for an hour, the hour for a day, the day for a week or month, and the month for a year.
		/// </summary>
		private DateTime GetBegin(DateTime Initial, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, Initial.Second, 0);
				case ChartPeriodEnum.Hour:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, 0);
				case ChartPeriodEnum.Day:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, 0, 0);
				case ChartPeriodEnum.Week:
				case ChartPeriodEnum.Month:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, 0, 0, 0);
				case ChartPeriodEnum.Year:
					return new DateTime(Initial.Year, Initial.Month, 1);
				default:
					return Initial;
			}
		}

		/// <summary>
		/// Inclusive slot end matching GetBegin. On a minute chart the slot is one second wide and
		/// closes at millisecond 999; on a year chart it runs to the last second of the month.
		/// </summary>
		private DateTime GetEnd(DateTime Initial, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, Initial.Second, 999);
				case ChartPeriodEnum.Hour:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, Initial.Minute, 59);
				case ChartPeriodEnum.Day:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, Initial.Hour, 59, 59);
				case ChartPeriodEnum.Week:
				case ChartPeriodEnum.Month:
					return new DateTime(Initial.Year, Initial.Month, Initial.Day, 23, 59, 59);
				case ChartPeriodEnum.Year:
					return new DateTime(Initial.Year, Initial.Month, DateTime.DaysInMonth(Initial.Year, Initial.Month), 23, 59, 59);

				default:
					return Initial;
			}
		}

		/// <summary>
		/// Builds an OR of LIKE tests on Originator and Terminator, one per route, with single
		/// quotes doubled inside each template. A null or empty route list returns an empty string,
		/// which GetCalls treats as no trunk filter. A null ItemTemplate becomes an empty pattern.
		/// </summary>
		private String GetTrunksFilter(IEnumerable<Route> selectedTrunks)
        {
			String result = String.Empty;
			if (selectedTrunks != null)
            {
				String[] trunks = selectedTrunks.Select(x => "(Originator LIKE '" + x.ItemTemplate?.Replace("'", "''") + "' OR Terminator LIKE '" + x.ItemTemplate?.Replace("'", "''") + "')").ToArray();
				result = String.Join(" OR ", trunks);
            }
			return result;
		}

		/// <summary>
		/// Advances by one slot width, matching GetBegin and GetEnd. AddMonths keeps year slots on
		/// month boundaries.
		/// </summary>
		private DateTime GetIncrement(DateTime Initial, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return Initial.AddSeconds(1);
				case ChartPeriodEnum.Hour:
					return Initial.AddMinutes(1);
				case ChartPeriodEnum.Day:
					return Initial.AddHours(1);
				case ChartPeriodEnum.Week:
				case ChartPeriodEnum.Month:
					return Initial.AddDays(1);
				case ChartPeriodEnum.Year:
					return Initial.AddMonths(1);
				default:
					return Initial;
			}
		}

		/// <summary>
		/// The whole aligned period, used as the query window for every source.
		/// </summary>
		private ChartTimePeriodModel GetPeriodForCalls(ChartPeriodSettingsModel settings)
		{
			DateTime begin = GetPeriodBegin(settings.Begin, settings.Period);
			DateTime end = GetPeriodEnd(begin, settings.Period);
			return new ChartTimePeriodModel(begin, end);
		}

		/// <summary>
		/// Gives each group of Views consecutive keys the localized month name, starting from
		/// January of Begin's year. Keys are added directly, so the loop relies on Total being a
		/// multiple of Views, which the TotalPoints formulas ensure.
		/// </summary>
		private Dictionary<int, string> GetTicksForYears(DateTime Begin, int Total, int Views)
		{
			DateTime tyInitial = GetPeriodBegin(Begin, ChartPeriodEnum.Year);
			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				for (int i = 0; i < Views; i++)
				{
					var Title = tyInitial.ToString("MMMM", CultureInfo.CurrentUICulture);
					result.Add(j + i, Title);
				}
				tyInitial = tyInitial.AddMonths(1);
			}
			return result;
		}


		/// <summary>
		/// Fills every key with an empty label first, then gives each group of Views keys its day
		/// number, starting at 1. Begin is not read here.
		/// </summary>
		private Dictionary<int, string> GetTicksForMonth(DateTime Begin, int Total, int Views)
		{
			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int i = 1; i < Total + 1; i++)
			{
				result.Add(i, "");
			}
			int position = 1;
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				for (int i = 0; i < Views; i++)
				{
					result[j+i] = (position).ToString();
				}
				position++;
			}
			return result;
		}

		/// <summary>
		/// Labels come from the localized weekday names, starting at the Monday of Begin's week,
		/// one per group of Views keys.
		/// </summary>
		private Dictionary<int, string> GetTicksForWeek(DateTime Begin, int Total, int Views)
		{
			DateTime wInitial = GetPeriodBegin(Begin, ChartPeriodEnum.Week);

			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int i = 1; i < Total + 1; i++)
			{
				result.Add(i, "");
			}
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				var Title = wInitial.ToString("dddd", CultureInfo.CurrentUICulture);
				for (int i = 0; i < Views; i++)
				{
					result[j + i] = Title;
				}
				wInitial = wInitial.AddDays(1);
			}
			return result;
		}

		/// <summary>
		/// One label per hour starting at midnight of Begin's day, repeated across the Views keys
		/// of each slot.
		/// </summary>
		private Dictionary<int, string> GetTicksForDay(DateTime Begin, int Total, int Views)
		{
			DateTime dInitial = GetPeriodBegin(Begin, ChartPeriodEnum.Day);

			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int i = 1; i < Total + 1; i++)
			{
				result.Add(i, "");
			}
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				var Title = dInitial.ToString("HH:ss", CultureInfo.CurrentUICulture) ?? "";
				for (int i = 0; i < Views; i++)
				{
					result[j + i] = Title;
				}
				dInitial = dInitial.AddHours(1);
			}
			return result;
		}

		/// <summary>
		/// One label per minute starting at the top of Begin's hour, repeated across the Views keys
		/// of each slot.
		/// </summary>
		private Dictionary<int, string> GetTicksForHour(DateTime Begin, int Total, int Views)
		{
			DateTime hInitial = GetPeriodBegin(Begin, ChartPeriodEnum.Hour);

			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int i = 1; i < Total + 1; i++)
			{
				result.Add(i, "");
			}
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				var Title = hInitial.ToString("mm:ff", CultureInfo.CurrentUICulture) ?? "";
				for (int i = 0; i < Views; i++)
				{
					result[j + i] = Title;
				}
				hInitial = hInitial.AddMinutes(1);
			}
			return result;
		}

		/// <summary>
		/// Two-digit second labels in the invariant culture, starting at second 00, one per group
		/// of Views keys.
		/// </summary>
		private Dictionary<int, string> GetTicksForMinute(DateTime Begin, int Total, int Views)
		{
			Begin = GetPeriodBegin(Begin, ChartPeriodEnum.Minute);
			Dictionary<int, string> result = new Dictionary<int, string>();
			for (int i = 1; i < Total + 1; i++)
			{
				result.Add(i, "");
			}
			for (int j = 1; j < Total + 1; j = j + Views)
			{
				var Title = Begin.ToString("ss", CultureInfo.InvariantCulture);
				for (int i = 0; i < Views; i++)
				{
					result[j + i] = Title;
				}
				Begin = Begin.AddSeconds(1);
			}
			return result;
		}

		/// <summary>
		/// Returns true when a fetched call is to be left out. On a day chart running
		/// 00:00:00–23:59:59, a call from 23:50:00 to 00:10:00 the next day is dropped. On a minute
		/// chart only a start after End drops a call, so calls that began earlier and run into the
		/// minute are kept.
		/// </summary>
		private bool IsNotRight(DateTime From, DateTime Begin, DateTime To, DateTime End, ChartPeriodEnum Period)
		{
			switch (Period)
			{
				case ChartPeriodEnum.Minute:
					return From > End ? true : false;
				case ChartPeriodEnum.Hour:
				case ChartPeriodEnum.Day:
				case ChartPeriodEnum.Week:
				case ChartPeriodEnum.Month:
				case ChartPeriodEnum.Year:
				default:
					return From < Begin || To > End ? true : false;
			}
		}
	}
}
