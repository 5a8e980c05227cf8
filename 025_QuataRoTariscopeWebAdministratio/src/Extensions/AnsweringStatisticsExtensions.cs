/*
 * Builds SQL text that counts rows in Calls for one dashboard scope and one answered or unanswered
 * state. It also turns a period choice into a from/to pair of local times. ToSQL picks the scope
 * filter and appends the shared date, direction and answer conditions from GetCommonSQLPart. The
 * date condition keeps the literal placeholders '{0}' and '{1}', so the returned string must be
 * formatted with a start and end, such as the pair from ToTimePoints, before it can run.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using System;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Extensions
{
    public static class AnsweringStatisticsExtensions
    {
        /// <summary>
        /// Scope is chosen by the first positive ID in the order NodeID, DeviceID, DepartmentID,
        /// AbonentID. For example, NodeID 3 with DeviceID 5 filters by node only and ignores the
        /// device. IDs are written into the text as integers.
        /// </summary>
        public static string ToSQL(this AnsweringStatisticsConfiguration config, bool Answered)
        {
            StringBuilder sb = new();

            if (config.NodeID > 0)
            {
                sb.Append("select count(*) from Calls");
                // Node scope counts the calls of every PBX whose NodeID matches.
                sb.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.NodeID));
                sb.Append(GetCommonSQLPart(config, Answered));
            }
            else if (config.DeviceID > 0)
            {
                sb.Append("select count(*) from Calls");
                // Device scope compares the ID directly to PBXID.
                sb.Append(string.Format(" where PBXID={0}", config.DeviceID));
                sb.Append(GetCommonSQLPart(config, Answered));
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                // Recursive CTE: the anchor row is the chosen department, and each pass adds
                // departments whose ParentId is already in TREE. TREE therefore holds that
                // department and all its descendants.
                sb.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                sb.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.DepartmentID));
                sb.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sb.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sb.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                sb.Append(" select count(*) from Calls");
                // A call qualifies if either side's abonent belongs to a department in the tree.
                // Since Calls rows are counted, a call between two such abonents is counted once.
                sb.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sb.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sb.Append(GetCommonSQLPart(config, Answered));
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sb.Append("select count(*) from Calls");
                sb.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.DepartmentID));
                sb.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.DepartmentID));
                sb.Append(GetCommonSQLPart(config, Answered));
            }
            else if (config.AbonentID > 0)
            {
                sb.Append("select count(*) from Calls");
                sb.Append(string.Format(" where (ToAbonentID={0}", config.AbonentID));
                sb.Append(string.Format(" or FromAbonentID={0})", config.AbonentID));
                sb.Append(GetCommonSQLPart(config, Answered));
            }
            else
            {
                // With no positive ID, the query selects only the placeholder text. After
                // formatting, it returns the two bounds joined by a dash rather than a count.
                sb.Append("select '{0}-{1}'");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Uses local time. Week periods start at Monday 00:00 and end seven days later. Hour
        /// periods are whole hours ending at the start of the current hour.
        /// </summary>
        public static Tuple<DateTime, DateTime> ToTimePoints(this CallStatisticsPeriodEnum period)
        {
            DateTime Now = DateTime.Now;
            switch (period)
            {
                case CallStatisticsPeriodEnum.LastWeek:
                    // Moving Now back seven days lands in the previous week, whose Monday is then
                    // taken.
                    DateTime tmpWeek = CallStatisticsExtensions.StartOfWeek(Now.AddDays(-7), DayOfWeek.Monday);
                    // Rebuilding the value from Year, Month and Day drops any time of day
                    // StartOfWeek may keep.
                    DateTime fromWeek = new DateTime(tmpWeek.Year, tmpWeek.Month, tmpWeek.Day, 0, 0, 0);
                    return new Tuple<DateTime, DateTime>(fromWeek, fromWeek.AddDays(7));

                case CallStatisticsPeriodEnum.ThisWeek:
                    DateTime tmpWeekThis = CallStatisticsExtensions.StartOfWeek(Now, DayOfWeek.Monday);
                    DateTime fromWeekThis = new DateTime(tmpWeekThis.Year, tmpWeekThis.Month, tmpWeekThis.Day, 0, 0, 0);
                    return new Tuple<DateTime, DateTime>(fromWeekThis, fromWeekThis.AddDays(7));

                case CallStatisticsPeriodEnum.Yesterday:
                    DateTime tmpYesterday = Now.AddDays(-1);
                    // The day ends at 23:59:59, so under BETWEEN a call in the fraction of a
                    // second after that is not counted.
                    return new Tuple<DateTime, DateTime>(new DateTime(tmpYesterday.Year, tmpYesterday.Month, tmpYesterday.Day, 0, 0, 0), new DateTime(tmpYesterday.Year, tmpYesterday.Month, tmpYesterday.Day, 23, 59, 59));

                case CallStatisticsPeriodEnum.Today:
                    return new Tuple<DateTime, DateTime>(new DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0), new DateTime(Now.Year, Now.Month, Now.Day, 23, 59, 59));

                case CallStatisticsPeriodEnum.LastHours12:
                    DateTime from12 = Now.AddHours(-12);
                    // The start is truncated to the hour: at 14:35 this gives 02:00, and the
                    // window runs to 14:00, leaving out the current partial hour.
                    DateTime fromHours12 = new DateTime(from12.Year, from12.Month, from12.Day, from12.Hour, 0, 0);
                    return new Tuple<DateTime, DateTime>(fromHours12, fromHours12.AddHours(12));

                case CallStatisticsPeriodEnum.LastHours6:
                    DateTime from6 = Now.AddHours(-6);
                    DateTime fromHours6 = new DateTime(from6.Year, from6.Month, from6.Day, from6.Hour, 0, 0);
                    return new Tuple<DateTime, DateTime>(fromHours6, fromHours6.AddHours(6));

                case CallStatisticsPeriodEnum.LastHour:
                // Any value not listed above falls back to the last-hour window; at 14:35 that is
                // 13:00 to 14:00.
                default:
                    DateTime from1 = Now.AddHours(-1);
                    DateTime fromHours1 = new DateTime(from1.Year, from1.Month, from1.Day, from1.Hour, 0, 0);
                    return new Tuple<DateTime, DateTime>(fromHours1, fromHours1.AddHours(1));
            }
        }

        /// <summary>
        /// Appends the date range, an optional direction filter and the answer condition. The text
        /// begins with " and", so it must follow a where clause.
        /// </summary>
        private static string GetCommonSQLPart(AnsweringStatisticsConfiguration config, bool Answered)
        {
            StringBuilder sb = new();

            sb.Append(" and CallDateTime between '{0}' and '{1}'");

            if (!config.AllDirections)
            {
                // The enum is written as its integer value.
                sb.Append(string.Format(" and CallDirection={0}", (int)config.Direction));
            }

            if (Answered)
            {
                // Answered means a record type other than 4, and with ZeroDurationIsNotAnswered it
                // also requires CallSeconds above zero.
                sb.Append(config.ZeroDurationIsNotAnswered ? " and (RecType<>4 and CallSeconds>0)" : " and RecType<>4");
            }
            else
            {
                // Unanswered means record type 4, and with ZeroDurationIsNotAnswered it also
                // includes any call whose CallSeconds equals zero.
                sb.Append(config.ZeroDurationIsNotAnswered ? " and (RecType=4 or CallSeconds=0)" : " and RecType=4");
            }

            return sb.ToString();
        }
    }
}
