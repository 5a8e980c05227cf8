/*
 * Builds the same kinds of count and label queries as the plain call-statistics variant, but
 * counts rows of viCalls. Every non-fallback count query also gets one extra condition on a
 * configurable column. ToSQL_C1 and ToSQL_C2 choose a node, device, department (optionally with
 * sub-departments) or abonent filter in that order. C1 uses the selection's own ID and C2 uses
 * CompareID, and both end with GetCommonSQLPart. That shared tail adds the '{0}'/'{1}' date range,
 * the optional direction filter and a Field/Compare/Value comparison. QuoteIdentifier and
 * GetCompareType turn the field name and comparison kind into SQL text for that comparison.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using System;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Extensions
{
    public static class CallStatisticsPlusExtensions
    {
        /// <summary>
        /// The primary-series count query, built with the same branch order as the plain variant:
        /// the first of NodeID, DeviceID, DepartmentID or AbonentID above zero decides the filter.
        /// </summary>
        public static string ToSQL_C1(this CallStatisticsPlusConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            if (config.NodeID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.NodeID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DeviceID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where PBXID={0}", config.DeviceID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                // Recursive CTE gathering the chosen department and all its descendants, so calls
                // from or to abonents anywhere in that subtree are counted.
                sqlBuilder.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                sqlBuilder.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.DepartmentID));
                sqlBuilder.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sqlBuilder.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sqlBuilder.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                sqlBuilder.Append(" select count(*) from viCalls");
                sqlBuilder.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sqlBuilder.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.DepartmentID));
                sqlBuilder.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.DepartmentID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.AbonentID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID={0}", config.AbonentID));
                sqlBuilder.Append(string.Format(" or FromAbonentID={0})", config.AbonentID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else
            {
                // Fallback when no ID is set. It carries no field condition, only the two
                // placeholders.
                sqlBuilder.Append("select '{0}-{1}'");
            }

            return sqlBuilder.ToString();
        }
        /// <summary>
        /// Comparison-series query. The branch is chosen by the primary selection's fields, but
        /// CompareID supplies the ID in every filter.
        /// </summary>
        public static string ToSQL_C2(this CallStatisticsPlusConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            if (config.NodeID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DeviceID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where PBXID={0}", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                sqlBuilder.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                sqlBuilder.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.CompareID));
                sqlBuilder.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sqlBuilder.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sqlBuilder.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                sqlBuilder.Append(" select count(*) from viCalls");
                sqlBuilder.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sqlBuilder.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sqlBuilder.Append("select count(*) from viCalls");
                sqlBuilder.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.CompareID));
                sqlBuilder.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.CompareID));
                sqlBuilder.Append(GetCommonSQLPart(config));
            }
            else if (config.AbonentID > 0)
            {
                sqlBuilder.Append("select count(*) from viCalls");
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
        /// Query returning the primary series name. It keeps the same branch order as ToSQL_C1 so
        /// the name matches the counted entity.
        /// </summary>
        public static string GetLabel_C1(this CallStatisticsPlusConfiguration config)
        {
            if (config.NodeID > 0) return string.Format("select Name from Nodes where ID={0}", config.NodeID);
            if (config.DeviceID > 0) return string.Format("select Name from PBXs where ID={0}", config.DeviceID);
            // The localized Resource.AndSubdeps suffix is appended in SQL to show the
            // sub-department scope.
            if (config.DepartmentID > 0 && config.IncludeSubDepartments) return string.Format("select Name + ' {0}' from Departments where ID={1}", Resource.AndSubdeps, config.DepartmentID);
            if (config.DepartmentID > 0 && !config.IncludeSubDepartments) return string.Format("select Name from Departments where ID={0}", config.DepartmentID);
            if (config.AbonentID > 0) return string.Format("select FullName from ab_mc_abonents where ID={0}", config.AbonentID);
            return "select 'NaN'";
        }
        /// <summary>
        /// Name query for the comparison series, looked up by CompareID with the same branch
        /// choice.
        /// </summary>
        public static string GetLabel_C2(this CallStatisticsPlusConfiguration config)
        {
            if (config.NodeID > 0) return string.Format("select Name from Nodes where ID={0}", config.CompareID);
            if (config.DeviceID > 0) return string.Format("select Name from PBXs where ID={0}", config.CompareID);
            if (config.DepartmentID > 0 && config.IncludeSubDepartments) return string.Format("select Name + ' {0}' from Departments where ID={1}", Resource.AndSubdeps, config.CompareID);
            if (config.DepartmentID > 0 && !config.IncludeSubDepartments) return string.Format("select Name from Departments where ID={0}", config.CompareID);
            if (config.AbonentID > 0) return string.Format("select FullName from ab_mc_abonents where ID={0}", config.CompareID);
            return "select 'NaN'";
        }
        /// <summary>
        /// Extends the plain common tail with a filter of the form [Field] op 'Value'. The date
        /// placeholders stay unformatted for the caller.
        /// </summary>
        private static string GetCommonSQLPart(CallStatisticsPlusConfiguration config)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append(" and CallDateTime between '{0}' and '{1}'");
            if (!config.AllDirections) sqlBuilder.Append(string.Format(" and CallDirection={0}", (int)config.Direction));
            // The value is always written as a quoted string literal with each apostrophe doubled.
            // For example, the value O'Neil becomes 'O''Neil'. The column name goes through
            // QuoteIdentifier and the operator comes from GetCompareType.
            sqlBuilder.Append(" and " + QuoteIdentifier(Convert.ToString(config.Field)) + " " + GetCompareType(config.Compare) + " '" + Convert.ToString(config.Value)?.Replace("'", "''") + "'");
            return sqlBuilder.ToString();
        }
        /// <summary>
        /// Wraps a column name in square brackets after trimming it and removing one outer bracket
        /// pair if present. Any inner ] is doubled, so "[Cost]" stays [Cost] and a]b becomes
        /// [a]]b]. A null or blank name yields [].
        /// </summary>
        private static string QuoteIdentifier(string name)
        {
            name = (name ?? string.Empty).Trim();
            if (name.Length >= 2 && name.StartsWith("[") && name.EndsWith("]"))
                name = name.Substring(1, name.Length - 2);
            return "[" + name.Replace("]", "]]") + "]";
        }
        /// <summary>
        /// Maps the comparison kind to its operator: Equally "=", NotEqual "&lt;&gt;", Larger
        /// "&gt;", Less "&lt;", EquallyLarger "&gt;=", LargerLess "&lt;=". Any other value falls
        /// back to "=".
        /// </summary>
        private static string GetCompareType(CompareType ctype)
        {
            if(ctype == CompareType.Equally) { return "="; }
            if (ctype == CompareType.NotEqual) { return "<>"; }
            if (ctype == CompareType.Larger) { return ">"; }
            if (ctype == CompareType.Less) { return "<"; }
            if (ctype == CompareType.EquallyLarger) { return ">="; }
            if (ctype == CompareType.LargerLess) { return "<="; }
            return "=";
        }
    }
}
