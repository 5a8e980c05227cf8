/*
 * Turns a LastCallTimeConfiguration into a single SQL query that returns the CallDateTime of the
 * newest matching call, where newest means the highest Calls.ID, not the latest time. The filters
 * are tried in a fixed order: node, device, department with sub-departments, department alone,
 * then abonent. The first ID above zero decides the query, and IDs are written into the text as
 * numbers.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Extensions
{
    public static class LastCallTimeConfigurationExtensions
    {
        public static string ToSQL(this LastCallTimeConfiguration config)
        {
            var sb = new StringBuilder();
            
            // Example: with NodeID -1 and DeviceID 5 this branch is skipped and the result is
            // select TOP 1 CallDateTime from Calls where PBXID=5 ORDER BY ID DESC.
            if (config.NodeID > 0)
            {
                sb.Append("select TOP 1 CallDateTime from Calls");
                sb.Append(string.Format(" where PBXID in (select ID from PBXs where NodeID={0})", config.NodeID));
                sb.Append(" ORDER BY ID DESC");
            }
            else if (config.DeviceID > 0)
            {
                sb.Append("select TOP 1 CallDateTime from Calls");
                sb.Append(string.Format(" where PBXID={0}", config.DeviceID));
                sb.Append(" ORDER BY ID DESC");
            }
            else if (config.DepartmentID > 0 && config.IncludeSubDepartments)
            {
                // Recursive CTE: TREE starts with the chosen department at Level 1 and keeps
                // adding departments whose ParentId is already in TREE, so it ends up holding the
                // whole subtree; a call matches when the abonent on either side belongs to any
                // department in it.
                sb.Append("WITH TREE AS (SELECT ROOT.Id, ROOT.ParentId,1 AS Level");
                sb.Append(string.Format(" FROM Departments ROOT WHERE ROOT.Id={0} UNION ALL", config.DepartmentID));
                sb.Append(" SELECT CHILD.Id,CHILD.ParentId,PARENT.Level + 1");
                sb.Append(" FROM Departments CHILD INNER JOIN TREE PARENT ON CHILD.ParentId = PARENT.Id");
                sb.Append(" WHERE CHILD.ParentId IS NOT NULL)");
                
                sb.Append(" select TOP 1 CallDateTime from Calls");
                sb.Append(" where (ToAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE))");
                sb.Append(" or FromAbonentID in (select ID from Abonents where DepartmentID in (SELECT Id  FROM TREE)))");
                sb.Append(" ORDER BY ID DESC");
            }
            else if (config.DepartmentID > 0 && !config.IncludeSubDepartments)
            {
                sb.Append("select TOP 1 CallDateTime from Calls");
                sb.Append(string.Format(" where (ToAbonentID in (select ID from Abonents where DepartmentID={0})", config.DepartmentID));
                sb.Append(string.Format(" or FromAbonentID in (select ID from Abonents where DepartmentID={0}))", config.DepartmentID));
                sb.Append(" ORDER BY ID DESC");
            }
            else if (config.AbonentID > 0)
            {
                sb.Append("select TOP 1 CallDateTime from Calls");
                sb.Append(string.Format(" where (ToAbonentID={0}", config.AbonentID));
                sb.Append(string.Format(" or FromAbonentID={0})", config.AbonentID));
                sb.Append(" ORDER BY ID DESC");
            }
            else
            {
                // When no ID is above zero, for example when all four are -1, the query returns
                // the newest call overall.
                sb.Append("SELECT TOP 1 CallDateTime FROM Calls ORDER BY ID DESC");
            }

            return sb.ToString();
        }

    }
}
