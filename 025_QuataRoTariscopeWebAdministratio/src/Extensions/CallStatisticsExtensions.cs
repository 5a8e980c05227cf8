/*
 * Builds the SQL text and chart time buckets for a call-statistics dashboard widget. ToSQL_C1 and
 * ToSQL_C2 pick one filter level from the configuration: node, device, department with or without
 * sub-departments, or abonent. Each returns a count query over Calls. Both end with
 * GetCommonSQLPart, so the text still holds '{0}' and '{1}' date-range placeholders. GetLabel_C1
 * and GetLabel_C2 build matching queries that return a display name for each series. ToTimePoints
 * turns a period into consecutive buckets, each with a start (X), an end (Y) and a label;
 * StartOfWeek supplies the week boundary.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Linq;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Extensions
{
    public static class CallStatisticsExtensions
    {
        /// <summary>
        /// Date-time pattern used for every bucket's X and Y strings in ToTimePoints, for example a
        /// start of day rendered as yyyyMMdd 00:00:00.
        /// </summary>
        public static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";
        /// <summary>
        /// Builds the count query for the first (primary) series from the configuration's own IDs.
        /// The branches are checked in a fixed order: NodeID, DeviceID, DepartmentID, AbonentID.
        /// The first ID above zero wins even if others are also set, so with NodeID=3 and
        /// DeviceID=5 only the node filter is used.
        /// </summary>
        public static string ToSQL_C1(this CallStatisticsConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            if (config.NodeID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                // A node covers several PBXs, so calls are matched through the set of PBX IDs
                // whose NodeID is the chosen node.
                sqlBuilder.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.NodeID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DeviceID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where PBXID={0}", config.DeviceID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                // Recursive CTE that collects the chosen department (Level 1) and every descendant
                // below it. Each pass joins Departments whose ParentId is an Id already in TREE,
                // so a chain root → child → grandchild yields levels 1, 2 and 3.
                sqlBuilder.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                sqlBuilder.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.DepartmentID));
                sqlBuilder.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sqlBuilder.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sqlBuilder.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                sqlBuilder.Append(" select count(*) from Calls");
                // A call counts if either its called or its calling abonent belongs to a
                // department in TREE. The OR lets a call between two abonents of the tree count
                // once, not twice.
                sqlBuilder.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sqlBuilder.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sqlBuilder.Append("select count(*) from Calls");
                // Without sub-departments the filter uses only abonents whose DepartmentID equals
                // the chosen department itself.
                sqlBuilder.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.DepartmentID));
                sqlBuilder.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.DepartmentID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.AbonentID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID={0}", config.AbonentID));
                sqlBuilder.Append(string.Format(" or FromAbonentID={0})", config.AbonentID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else
            {
                // When no ID is above zero, the query returns just a literal built from the two
                // placeholders, so it still accepts the same two format arguments as the other
                // branches.
                sqlBuilder.Append("select '{0}-{1}'");
            }

            return sqlBuilder.ToString();
        }
        /// <summary>
        /// Builds the count query for the comparison series. The branch is still chosen from
        /// NodeID, DeviceID, DepartmentID/IncludeSubDepartments and AbonentID, but every branch
        /// filters by CompareID instead. CompareID is therefore read as an ID of the same kind as
        /// the primary selection.
        /// </summary>
        public static string ToSQL_C2(this CallStatisticsConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            if (config.NodeID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DeviceID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where PBXID={0}", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                sqlBuilder.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                // The recursive department tree is rooted at CompareID here, so the comparison
                // department's descendants are included when IncludeSubDepartments is set.
                sqlBuilder.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.CompareID));
                sqlBuilder.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sqlBuilder.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sqlBuilder.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                sqlBuilder.Append(" select count(*) from Calls");
                sqlBuilder.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sqlBuilder.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.CompareID));
                sqlBuilder.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.AbonentID > 0)
            {
                sqlBuilder.Append("select count(*) from Calls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID={0}", config.CompareID));
                sqlBuilder.Append(string.Format(" or FromAbonentID={0})", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else
            {
                sqlBuilder.Append("select '{0}-{1}'");
            }
            return sqlBuilder.ToString();
        }
        /// <summary>
        /// Returns a query that yields the display name of the primary series. It uses the same
        /// branch order as ToSQL_C1, so the label and the count always refer to the same entity.
        /// </summary>
        public static string GetLabel_C1(this CallStatisticsConfiguration config)
        {
            if (config.NodeID > 0) return string.Format("select Name from Nodes where ID={0}", config.NodeID);
            if (config.DeviceID > 0) return string.Format("select Name from PBXs where ID={0}", config.DeviceID);
            // The localized Resource.AndSubdeps text is concatenated to the department name inside
            // SQL, so the label shows that sub-departments are included.
            if (config.DepartmentID > 0 && config.IncludeSubDepartments) return string.Format("select Name + ' {0}' from Departments where ID={1}",Resource.AndSubdeps,config.DepartmentID);
            if (config.DepartmentID > 0 && !config.IncludeSubDepartments) return string.Format("select Name from Departments where ID={0}", config.DepartmentID);
            // Abonent names come from FullName in ab_mc_abonents, not from the Abonents table used
            // by the count queries.
            if (config.AbonentID > 0) return string.Format("select FullName from ab_mc_abonents where ID={0}", config.AbonentID);
            // Fallback label query matching the fallback branch of ToSQL_C1.
            return "select 'NaN'";
        }
        /// <summary>
        /// Label query for the comparison series. It uses the same branch choice as GetLabel_C1,
        /// with CompareID as the looked-up ID.
        /// </summary>
        public static string GetLabel_C2(this CallStatisticsConfiguration config)
        {
            if (config.NodeID > 0) return string.Format("select Name from Nodes where ID={0}", config.CompareID);
            if (config.DeviceID > 0) return string.Format("select Name from PBXs where ID={0}", config.CompareID);
            if (config.DepartmentID > 0 && config.IncludeSubDepartments) return string.Format("select Name + ' {0}' from Departments where ID={1}",Resource.AndSubdeps, config.CompareID);
            if (config.DepartmentID > 0 && !config.IncludeSubDepartments) return string.Format("select Name from Departments where ID={0}", config.CompareID);
            if (config.AbonentID > 0) return string.Format("select FullName from ab_mc_abonents where ID={0}", config.CompareID);
            return "select 'NaN'";
        }
        /// <summary>
        /// Splits the chosen period into consecutive buckets ending at the local current time
        /// (DateTime.Now). Each point's X is the bucket start and Y its last second, both in
        /// DateTimeISOFormat. LastWeek and ThisWeek give 7 daily buckets, Monday to Sunday.
        /// Yesterday and Today give 12 two-hour buckets. LastHours12 and LastHours6 give 12 and 6
        /// hourly buckets. LastHour, and any other value, gives 6 ten-minute buckets.
        /// </summary>
        public static List<ChartPointModel> ToTimePoints(this CallStatisticsPeriodEnum period, bool ShowDate)
        {
            var points = new List<ChartPointModel>();
            var currentTime = DateTime.Now;
            switch (period)
            {
                case CallStatisticsPeriodEnum.LastWeek:
                    // Characters of the current culture's date separator, used to strip the
                    // separator left behind once the year is removed from a short date.
                    var separators = DateTimeFormatInfo.CurrentInfo.DateSeparator.ToCharArray();
                    // Going back seven days and then to that week's Monday gives the Monday of the
                    // previous calendar week.
                    var startPoint = StartOfWeek(currentTime.AddDays(-7), DayOfWeek.Monday);
                    var startOfDay = new DateTime(startPoint.Year, startPoint.Month, startPoint.Day, 0, 0, 0);
                    // With ShowDate the label is the short date without its year. For example, a
                    // short date in M/d/yyyy form becomes M/d/ after the year is replaced, then
                    // M/d after trimming. Otherwise the label is the abbreviated day name.
                    points.Add(new ChartPointModel() { X = startOfDay.ToString(DateTimeISOFormat), Y = new DateTime(startOfDay.Year, startOfDay.Month, startOfDay.Day, 23, 59, 59).ToString(DateTimeISOFormat), Label = ShowDate ? startOfDay.ToString("d").Replace(startOfDay.ToString("yyyy"), string.Empty).Trim(separators) : startOfDay.ToString("ddd") });
                    // Adds the remaining six days, Tuesday through Sunday, each spanning 00:00:00
                    // to 23:59:59.
                    for (int i = 1; i < 7; i++)
                    {
                        var date = startOfDay.AddDays(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, 23, 59, 59).ToString(DateTimeISOFormat), Label = ShowDate ? date.ToString("d").Replace(date.ToString("yyyy"), string.Empty).Trim(separators) : date.ToString("ddd") });
                    }
                    break;
                case CallStatisticsPeriodEnum.ThisWeek:
                    var separators1 = DateTimeFormatInfo.CurrentInfo.DateSeparator.ToCharArray();
                    // ThisWeek starts at the Monday of the current week, so it includes future
                    // days of the current week.
                    var startPoint1 = StartOfWeek(currentTime, DayOfWeek.Monday);
                    var startOfDay1 = new DateTime(startPoint1.Year, startPoint1.Month, startPoint1.Day, 0, 0, 0);
                    points.Add(new ChartPointModel() { X = startOfDay1.ToString(DateTimeISOFormat), Y = new DateTime(startOfDay1.Year, startOfDay1.Month, startOfDay1.Day, 23, 59, 59).ToString(DateTimeISOFormat), Label =ShowDate? startOfDay1.ToString("d").Replace(startOfDay1.ToString("yyyy"), string.Empty).Trim(separators1):startOfDay1.ToString("ddd") });
                    for (int i = 1; i < 7; i++)
                    {
                        var date = startOfDay1.AddDays(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, 23, 59, 59).ToString(DateTimeISOFormat), Label = ShowDate ? date.ToString("d").Replace(date.ToString("yyyy"), string.Empty).Trim(separators1) : date.ToString("ddd") });
                    }
                    break;
                case CallStatisticsPeriodEnum.Yesterday:
                    var yesterday = currentTime.AddDays(-1);
                    // Midnight at the start of yesterday.
                    var startPoint2 = new DateTime(yesterday.Year, yesterday.Month, yesterday.Day, 0, 0, 0);
                    // The first bucket covers 00:00:00 to 01:59:59; the label is the localized
                    // short time.
                    points.Add(new ChartPointModel() { X = startPoint2.ToString(DateTimeISOFormat), Y = new DateTime(startPoint2.Year, startPoint2.Month, startPoint2.Day, 1, 59, 59).ToString(DateTimeISOFormat), Label = startPoint2.ToShortTimeString() });
                    // i = 2, 4, ... 22 adds 11 more buckets, 12 in all. Each ends at hour i + 1,
                    // so the last runs 22:00:00 to 23:59:59.
                    for (int i = 2; i < 24; i += 2)
                    {
                        var date = startPoint2.AddHours(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, i + 1, 59, 59).ToString(DateTimeISOFormat), Label = date.ToShortTimeString() });
                    }
                    break;
                case CallStatisticsPeriodEnum.Today:
                    // Today's buckets start at midnight and cover the whole day, including hours
                    // still to come.
                    var startPoint3 = new DateTime(currentTime.Year, currentTime.Month, currentTime.Day, 0, 0, 0);
                    points.Add(new ChartPointModel() { X = startPoint3.ToString(DateTimeISOFormat), Y = new DateTime(startPoint3.Year, startPoint3.Month, startPoint3.Day, 1, 59, 59).ToString(DateTimeISOFormat), Label = startPoint3.ToShortTimeString() });
                    for (int i = 2; i < 24; i += 2)
                    {
                        var date = startPoint3.AddHours(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, i + 1, 59, 59).ToString(DateTimeISOFormat), Label = date.ToShortTimeString() });
                    }
                    break;
                case CallStatisticsPeriodEnum.LastHours12:
                    var last12hour = currentTime.AddHours(-12);
                    // The start is truncated to the whole hour. For example, at 14:35 it becomes
                    // 02:00, and the buckets run from 02:00 to 13:00–13:59:59, so the current
                    // partial hour is not included.
                    var last12 = new DateTime(last12hour.Year, last12hour.Month, last12hour.Day, last12hour.Hour, 0, 0);
                    points.Add(new ChartPointModel() { X = last12.ToString(DateTimeISOFormat), Y = new DateTime(last12.Year, last12.Month, last12.Day, last12.Hour, 59, 59).ToString(DateTimeISOFormat), Label = last12.ToShortTimeString() });
                    for (int i = 1; i < 12; i++)
                    {
                        var date = last12.AddHours(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, date.Hour, 59, 59).ToString(DateTimeISOFormat), Label = date.ToShortTimeString() });
                    }
                    break;
                case CallStatisticsPeriodEnum.LastHours6:
                    var last6hour = currentTime.AddHours(-6);
                    // Same pattern as LastHours12 with a six-hour start: at 14:35 the buckets
                    // cover 08:00 through 13:59:59.
                    var last6 = new DateTime(last6hour.Year, last6hour.Month, last6hour.Day, last6hour.Hour, 0, 0);
                    points.Add(new ChartPointModel() { X = last6.ToString(DateTimeISOFormat), Y = new DateTime(last6.Year, last6.Month, last6.Day, last6.Hour, 59, 59).ToString(DateTimeISOFormat), Label = last6.ToShortTimeString() });
                    for (int i = 1; i < 6; i++)
                    {
                        var date = last6.AddHours(i);
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, date.Hour, 59, 59).ToString(DateTimeISOFormat), Label = date.ToShortTimeString() });
                    }
                    break;
                case CallStatisticsPeriodEnum.LastHour:
                default:
                    var lastHour = currentTime.AddHours(-1);
                    // The hour before now, truncated to its start. For example, at 14:35 it
                    // becomes 13:00, so the buckets cover the whole previous clock hour.
                    var last = new DateTime(lastHour.Year, lastHour.Month, lastHour.Day, lastHour.Hour, 00, 0);
                    // The first bucket is 13:00:00–13:09:59. The mm:ss label shows only minutes
                    // and seconds, such as 00:00, 10:00 and so on.
                    points.Add(new ChartPointModel() { X = last.ToString(DateTimeISOFormat), Y = new DateTime(last.Year, last.Month, last.Day, last.Hour, 9, 59).ToString(DateTimeISOFormat), Label = last.ToString("mm:ss") });
                    for (int i = 10; i < 60; i += 10)
                    {
                        var date = last.AddMinutes(i);
                        // For i = 10…50 the end minute is i + 9, so the last bucket ends at minute
                        // 59, second 59 of the same hour.
                        points.Add(new ChartPointModel() { X = date.ToString(DateTimeISOFormat), Y = new DateTime(date.Year, date.Month, date.Day, date.Hour, i + 9, 59).ToString(DateTimeISOFormat), Label = date.ToString("mm:ss") });
                    }
                    break;
            }
            return points;
        }
        /// <summary>
        /// Returns the date (time cleared) of the most recent day that is startOfWeek, on or before
        /// dt.
        /// </summary>
        public static DateTime StartOfWeek(this DateTime dt, DayOfWeek startOfWeek)
        {
            // The days to step back, kept within 0–6. With a Monday start, Wednesday (3) gives (7
            // + 2) % 7 = 2 and Sunday (0) gives (7 − 1) % 7 = 6; the added 7 keeps the remainder
            // from going negative.
            int diff = (7 + (dt.DayOfWeek - startOfWeek)) % 7;
            return dt.AddDays(-1 * diff).Date;
        }
        /// <summary>
        /// Shared tail for every non-fallback query: a date-range condition plus an optional
        /// direction filter.
        /// </summary>
        private static string GetCommonSQLPart(CallStatisticsConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            // The '{0}' and '{1}' placeholders are left unformatted here, so the finished query
            // must be formatted with start and end values before it is run.
            sqlBuilder.Append(" and CallDateTime between '{0}' and '{1}'");
            // When not every direction is wanted, the Direction enum is written as its integer
            // value and compared with CallDirection.
            if (!config.AllDirections) sqlBuilder.Append(string.Format(" and CallDirection={0}", (int)config.Direction));
            return sqlBuilder.ToString();
        }
    }
}
