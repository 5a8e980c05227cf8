/*
 * Turns a FilterGridView into SQL Server query text. GetSql joins SELECT with an optional TOP, the
 * chosen fields, FROM Source, a WHERE from GetSqlFilter, GROUP BY when any field is Grouped, ORDER
 * BY and optional OFFSET paging. GetRowsCount uses the same combined filter, so the count and the
 * page queries see the same rows.
 */
using System.Linq;
using System.Text;

namespace QuataRo.Shared.ViewModels
{
    public static class DataGridViewExtensions
    {
        public static string GetSqlFilter(this FilterGridView view)
        {
            // When both filters are set this gives "(A) AND (B)". Otherwise plain concatenation
            // returns whichever one is set, or empty, and a null ConstantFilter counts as empty.
            return !string.IsNullOrEmpty(view.ConstantFilter) && !string.IsNullOrEmpty(view.Filter)
                    ? $"({view.ConstantFilter}) AND ({view.Filter})"
                    : (view.ConstantFilter ?? string.Empty) + view.Filter;
        }

        public static string GetSql(this FilterGridView view, int pageNumber = 0, int rowsPage = 0)
        {
            // A single Grouped field switches every selected column to an aggregate and adds GROUP
            // BY.
            bool isGrouped = view.Fields.Any(x => x.GroupFunction == GroupFunction.Grouped);

            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT ");

            // TOP is used only without paging; when rowsPage is set, the OFFSET clause limits the
            // rows instead.
            if (view.RowLimit > 0 && rowsPage == 0)
            {
                sql.AppendFormat(GetTopSqlPart(view.RowLimit));
            }

            sql.Append(GetSelectSqlPart(view, isGrouped));
            sql.AppendFormat(" FROM {0}", view.Source);
            sql.Append(GetWhereSqlPart(view.GetSqlFilter()));

            if (isGrouped)
            {
                sql.Append(GetGroupBySqlPart(view.Fields));
            }

            // ORDER BY is always written, which OFFSET ... FETCH requires.
            sql.Append(GetOrderBySqlPart(view));

            // Example: pageNumber 3 and rowsPage 50 give OFFSET ((3 - 1) * 50) ROWS FETCH NEXT 50
            // ROWS ONLY, which skips 100 rows.
            if (rowsPage > 0 && pageNumber > 0)
            {
                sql.Append(GetOffsetSqlPart(pageNumber, rowsPage));
            }

            return sql.ToString();
        }

        private static string GetTopSqlPart(int countRows)
        {
            return $" TOP {countRows} ";
        }

        private static string GetSelectSqlPart(FilterGridView view, bool isGrouped)
        {
            StringBuilder field = new StringBuilder();

            // A field is selected when hidden fields are requested, when it is AlwaysInclude or
            // Visible, or when a coloring rule tests its ShortName.
            foreach (var viewField in view.Fields.Where(x => view.RequestHiddenFields || x.AlwaysInclude || x.Visible || view.ColoringRows.Any(y => y.ColumnShortName == x.ShortName)))
            {
                // With grouping, Avg on Price gives "AVG (Price)". A Grouped field has empty text,
                // so it becomes just " (Price)".
                string fullName = isGrouped ? $"{viewField.GetGroupFunction().GetText()} ({viewField.FullName})" : viewField.FullName;

                field.Append(fullName);
                field.Append($" AS {viewField.ShortName}, ");
            }

            // Drops the trailing ", ". If no field qualified, the length would go negative and
            // StringBuilder throws.
            field.Length -= 2;

            return field.ToString();
        }

        private static string GetWhereSqlPart(string filter)
        {
            if (!string.IsNullOrEmpty(filter))
            {
                return " WHERE " + filter + " ";
            }

            return string.Empty;
        }

        private static string GetGroupBySqlPart(System.Collections.Generic.List<FilterViewField> viewFields)
        {
            StringBuilder result = new StringBuilder();
            result.Append(" GROUP BY ");

            foreach (var item in viewFields.Where(x => x.GroupFunction == GroupFunction.Grouped))
            {
                result.Append(item.ShortName + ", ");
            }

            result.Length -= 2;

            return result.ToString();
        }

        private static string GetOrderBySqlPart(FilterGridView view)
        {
            StringBuilder orderBy = new StringBuilder();

            if (view.SortedFieldNames.Count > 0)
            {
                // Each name is looked up by ShortName, and that field's own SortDirection supplies
                // Asc or Desc.
                var fields = view.SortedFieldNames.Select(x => view.Fields.SingleOrDefault(y => y.ShortName == x)).ToList();

                orderBy.Append(" ORDER BY ");

                foreach (var field in fields)
                {
                    orderBy.AppendFormat("{0} {1}, ", field.ShortName, field.SortDirection);
                }

                orderBy.Length -= 2;

            }
            else
            {
                // Falls back to ordering by an ID column of the source.
                orderBy.Append(" ORDER BY ID");
            }

            return orderBy.ToString();
        }

        private static string GetOffsetSqlPart(int pageNumber, int rowsPage)
        {
            return string.Format(" OFFSET (({0} - 1) * {1}) ROWS FETCH NEXT {2} ROWS ONLY", pageNumber, rowsPage, rowsPage);
        }

        public static string GetRowsCount(this FilterGridView view)
        {
            // Counts the first field's ShortName, so Fields must not be empty. The WHERE clause
            // matches GetSql, but no TOP or GROUP BY is applied.
            StringBuilder sql = new StringBuilder($"SELECT Count({view.Fields[0].ShortName}) FROM {view.Source}");

            var filter = view.GetSqlFilter();

            if (filter.Any())
            {
                sql.AppendFormat(" WHERE {0} ", filter);
            }

            return sql.ToString();
        }
    }
}
