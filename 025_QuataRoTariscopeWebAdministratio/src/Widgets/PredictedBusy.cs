/*
 * Produces chart data for today's predicted silence on one PBX, or on the rows with a null PBXID,
 * plus a marker for the time since the last actual call. Update takes the prediction series from
 * GetPrediction and the seconds since the last call from GetTimeSinceLastCall. It mirrors both
 * against the series maximum, so longer predicted silence plots lower. The results are written as
 * comma-joined "[x, y]" strings (FirstLine, Ticks, MinorTicks, CurrentValue), together with a
 * suggested Y-axis maximum and a label angle.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class PredictedBusy : WidgetBase
    {
        /// <summary>
        /// In the query template, {0} and {1} are the day bounds and {2} is the PBXID condition,
        /// either "is null" or "= n"; rows come back sorted by RecDate.
        /// </summary>
        const string DATA_SQL = @"select Silence, RecDate from PredictedSilenceToday 
                                  where RecDate >= '{0}' and RecDate <= '{1}' and PBXID {2}
                                  order by RecDate";

        public string FirstLine { get; set; }
        public string CurrentValue { get; set; }
        public string Ticks { get; set; }
        public string MinorTicks { get; set; }
        public int RecommendedMaxY { get; set; }
        public int LabelsAngle { get; set; }
        public PredictedBusy() : this(-1) { }

        public PredictedBusy(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.PredictedBusyName;
            Title = Name;
            Description = Resources.Resource.PredictedBusyDesc;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new PredictedBusyConfiguration();
        }

        public override string GetUID()
        {
            return "{10D86C7E-940C-4FC8-B459-DAD4AEB8E4B2}";
        }

        public override void Update()
        {
            var Configuration = base.Configuration as PredictedBusyConfiguration;
            var pdata = GetPrediction(Configuration.PBXID);
            float callTime = GetTimeSinceLastCall(Configuration.PBXID);
            // An empty series gives a maximum of 0.
            int maxValue = pdata.Count > 0 ? pdata.Max(x => x.Value) : 0;
            // The marker is mirrored the same way as the series. With a maximum of 600 and a last
            // call 150 seconds ago, it sits at 450. If the last call is older than the maximum, or
            // float.MaxValue came back because there are no calls, it sits at 0.
            if (callTime > maxValue)
            {
                callTime = 0;
            }
            else
            {
                callTime = Math.Abs(callTime - maxValue);
            }
            List<string> data = new List<string>();
            List<string> ticks = new List<string>();
            List<string> minorTicks = new List<string>();
            int index = 0;
            foreach (var item in pdata)
            {
                data.Add(string.Format("[{0}, {1}]", index, Math.Abs(item.Value - maxValue)));
                // Even indexes become minor tick labels and odd ones major labels, each written as
                // [index, "HH:mm"]; for example, index 3 at 01:30 gives [3, "01:30"].
                if (index % 2 == 0)
                {
                    minorTicks.Add(string.Format("[{0}, \"{1:HH:mm}\"]", index, item.Key));
                }
                else
                {
                    ticks.Add(string.Format("[{0}, \"{1:HH:mm}\"]", index, item.Key));
                }
                // The rows are time-sorted, so the last slot not later than now wins and the
                // marker sits at the latest slot that has started. If every slot is in the future,
                // CurrentValue keeps its previous value.
                if (item.Key <= DateTime.Now)
                {
                    CurrentValue = string.Format("[{0}, {1}]", index, callTime);
                }
                index++;
            }

            Ticks = string.Join(",", ticks);
            MinorTicks = string.Join(",", minorTicks);
            FirstLine = string.Join(",", data);
            // Adds 15 percent headroom and truncates, so a maximum of 600 gives 690.
            RecommendedMaxY = (int)(maxValue * 1.15);
            // Exactly 48 major ticks (96 points) turn the labels vertical, more than 12 tilt them
            // 45 degrees, and otherwise they stay flat.
            LabelsAngle = ticks.Count == 48 ? 90 : ticks.Count > 12 ? 45 : 0;
        }

        /// <summary>
        /// Returns the seconds since the Calls row with the highest ID, limited to one PBX only
        /// when PBXID is positive. It returns float.MaxValue when no row exists, which Update turns
        /// into a zero marker.
        /// </summary>
        private float GetTimeSinceLastCall(int PBXID = -1)
        {
            string tlSql = PBXID > 0 ? $"select TOP 1 CallDateTime from Calls where PBXID={PBXID} ORDER BY ID DESC" : @"SELECT TOP 1 CallDateTime FROM Calls ORDER BY ID DESC";
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (var cmd = MSSQL.NewQuery(cn, tlSql))
                {
                    using (var rdr = cmd.ExecuteReader())
                    {
                        if (rdr.HasRows && rdr.Read())
                        {
                            var time = DateTime.Now - rdr.GetDateTime(0);
                            return (float)time.TotalSeconds;
                        }
                    }
                }
            }
            return float.MaxValue;
        }

        /// <summary>
        /// Reads today's predicted rows from local midnight to 23:59:59. A PBXID of -1 selects rows
        /// with a null PBXID, and any other value is matched exactly. When two rows share a
        /// timestamp, only the first value read is kept.
        /// </summary>
        private Dictionary<DateTime, int> GetPrediction(int PBXID = 1)
        {
            var daytime = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0);
            var daytime2 = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59);
            var sql = string.Format(DATA_SQL, daytime.ToString(CallStatisticsExtensions.DateTimeISOFormat), daytime2.ToString(CallStatisticsExtensions.DateTimeISOFormat), PBXID == -1 ? "is null" : $"= {PBXID}");
            Dictionary<DateTime, int> chartdata = new Dictionary<DateTime, int>();
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                using (var cmd = MSSQL.NewQuery(cn, sql))
                {
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var tm = rdr.GetDateTime(1);
                            if (!chartdata.ContainsKey(tm))
                            {
                                chartdata.Add(tm, rdr.GetInt32(0));
                            }
                        }
                    }
                }
            }
            return chartdata;
        }
    }
}
