/*
 * Builds T-SQL text for the administration grid views: GetQuery and GetQuery2 assemble a whole
 * SELECT from a FilterGridView's fields, source, filters, grouping, sorting and paging, and the
 * many small extension methods each turn one filter setting into a WHERE fragment, returning an
 * empty string when that setting is unset. GetQuery2 differs by reading each column expression
 * from viCallsFields resources and appending join text from viCallsJoins, which GetQueryJoins and
 * AddJoinString deduplicate. User text passes through EscapeLiteral, IntegerLiteral,
 * IntegerListLiteral or DecimalLiteral before concatenation, while int lists are joined directly.
 * SourceToSql and DestinationToSql also query the Abonents table for non-admin users, and a few
 * converters shape DataTables, view names and view collections for the UI.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using QuataRo.Shared.Logger;

using QuataRo.Tariscope.WebAdministration.TariscopeViews.Resources;
using QuataRo.Tariscope.WebAdministration.Models;
using ViewTypeModel = QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewTypeModel;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers
{
    /// <summary>
    /// Stateless except for the public static DateTimeISOFormat field, so its methods can be called
    /// from any request in any order.
    /// </summary>
    public static class TariscopeViewsManagerExtensions
    {        

        /// <summary>
        /// Returns the full statement as clause strings joined by single spaces; clauses that come
        /// out empty leave runs of spaces, which SQL ignores. Fields are taken straight from
        /// FullName, so Source must supply every column they name. The forExport switch drops
        /// AlwaysInclude columns that are not also Visible.
        /// </summary>
        public static string GetQuery(this FilterGridView filter, string Filter = null, int? start = null, int? stop = null, bool forExport = false)
        {
            string Header = String.Empty;
            // Paging: with only stop given the query becomes TOP(stop); with neither given,
            // RowLimit applies when positive; otherwise plain SELECT and OFFSET/FETCH below. For
            // start=40, stop=20 the result ends "OFFSET 40 ROWS FETCH NEXT 20 ROWS ONLY", so stop
            // is a page size, not an end index.
            if (start==null && stop!=null)
            {
                Header = String.Format("SELECT TOP({0})", stop);
            }
            else if (start == null && stop == null && filter.RowLimit > 0)
            {
                Header = String.Format("SELECT TOP({0})", filter.RowLimit);
            }
            else
            {
                Header = "SELECT";
            }

            // The culture name becomes FORMAT's third argument, so formatted values follow the
            // current thread's culture, for example "de-DE".
            System.Globalization.CultureInfo currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // A single field with a Count group function switches the whole query into grouped
            // mode: every included field is wrapped in the text of its own group function, and
            // only the Count-marked fields go into GROUP BY.
            bool isGrouped = filter.Fields.Any(x => x.GroupFunction == GroupFunction.Count);
            // A field with FullName "Cost", template "N2" and culture "de-DE" yields
            // "FORMAT(Cost,'N2', 'de-DE') AS Cost" in the ungrouped branch; blank templates emit
            // the bare FullName. ShortName is the alias that ORDER BY refers to later.
            string Fields = isGrouped ?
                string.Join(", ", filter.Fields.FindAll(p => (p.AlwaysInclude && !forExport) || p.Visible).Select(item => (item.GetGroupFunction().GetText() + "(" + item.FullName + ") AS " + item.ShortName))) :
                string.Join(", ", filter.Fields.FindAll(p => (p.AlwaysInclude && !forExport) || p.Visible).Select(item => ((string.IsNullOrWhiteSpace(item.FormatTemplate) ? item.FullName : "FORMAT(" + item.FullName + ",'" + item.FormatTemplate + "', '" + currentCulture.Name + "')") + " AS " + item.ShortName)));

            string From = "FROM " + filter.Source;
            // ConstantFilter and Filter are joined by a space only, with no AND, so together they
            // must already form a valid condition.
            string totalFilter = filter.ConstantFilter + " " + filter.Filter;
            // The extra Filter argument gets an AND only when the stored filters are non-blank.
            // With both stored filters empty, totalFilter is a single space, the AND is skipped
            // and the result is just spaces plus Filter.
            string FilterString = string.IsNullOrWhiteSpace(Filter) ? totalFilter : totalFilter + " " + (string.IsNullOrWhiteSpace(totalFilter) ? "" : " AND") + " " + Filter;
            string Where = string.IsNullOrWhiteSpace(FilterString) ? "" : "WHERE " + FilterString;
            string GroupBy = isGrouped ? ("GROUP BY " + string.Join(", ", filter.Fields.FindAll(x => x.GroupFunction == GroupFunction.Count).Select(item => item.FullName))) : "";
            string OrderBy = string.Empty;
            if (isGrouped)
            {
                // A Source without a parenthesis is treated as a plain name and used to qualify
                // the first Count field; a Source containing "(" gets no prefix.
                OrderBy = "ORDER BY " + (!filter.Source.Contains('(') ? filter.Source + "." : string.Empty) + (filter.Fields.FirstOrDefault(x => x.GroupFunction == GroupFunction.Count)?.FullName ?? "ID") + " ASC";
            }

            // Explicit sorting replaces the default ORDER BY. Sorted fields are collected in
            // Fields order and then reversed, so the last sorted field becomes the primary key:
            // sorted fields A (asc) then B (desc) give "ORDER BY Src.B DESC,Src.A ASC".
            if (filter.SortedFieldNames.Count > 0)
            {
                
                List<string> fieldSorting = new List<string>();
                foreach(var f in filter.Fields)
                {
                    if (f.IsSortedBy)
                    {
                        fieldSorting.Add((isGrouped || filter.Source.Contains('(') ? "" : filter.Source + ".") + f.ShortName + " " + (f.SortDirection == SortDirection.Asc ? "ASC" : "DESC"));
                    }
                }
                fieldSorting.Reverse();
                OrderBy = "ORDER BY " + string.Join(",", fieldSorting);
            }
            else if(!isGrouped)
            {
                // Ungrouped default order is Source.ID, or FromAbonent when Source contains "(".
                OrderBy = "ORDER BY " + (!filter.Source.Contains('(') ? filter.Source + ".ID" : "FromAbonent") + " ASC";
            }

            // When the grouping uses FromDepartment, an ORDER BY mentioning FromAbonent is
            // rewritten so the ordering names the department column that the grouping uses.
            if (GroupBy.Contains("FromDepartment") && OrderBy.Contains("FromAbonent")) OrderBy = OrderBy.Replace("FromAbonent", "FromDepartment");
            
            // OFFSET appears only with start, and FETCH NEXT only when stop is also given. Both
            // rely on the ORDER BY built above, which SQL Server requires for OFFSET.
            string pos = start != null ? string.Format("OFFSET {0} ROWS", start.Value) : "";
            string rlimit = start != null && stop!=null? string.Format("FETCH NEXT {0} ROWS ONLY", stop.Value) : "";

            return Header + " " + Fields + " " + From + " " + Where + " " + GroupBy + " " + OrderBy + " " + pos + " " + rlimit;
        }

        /// <summary>
        /// Follows GetQuery's paging, filter and grouping rules, but always includes AlwaysInclude
        /// fields, maps field names to column expressions through GetQueryFields and appends the
        /// needed joins right after Source.
        /// </summary>
        public static string GetQuery2(this FilterGridView filter, string Filter = null, int? start = null, int? stop = null)
        {
            string Header = String.Empty;
            if (start == null && stop != null)
            {
                Header = String.Format("SELECT TOP({0})", stop);
            }
            else if (start == null && stop == null && filter.RowLimit > 0)
            {
                Header = String.Format("SELECT TOP({0})", filter.RowLimit);
            }
            else
            {
                Header = "SELECT";
            }

            bool isGrouped = filter.Fields.Any(x => x.GroupFunction == GroupFunction.Count);

            // Each included field is resolved through the viCallsFields resources rather than
            // emitted as its raw FullName.
            string Fields = GetQueryFields(filter.Fields.FindAll(p => p.AlwaysInclude || p.Visible), isGrouped);

            // Join text follows the source, so any alias declared in Source, such as "Calls AS c",
            // is visible to the joins and the field expressions.
            string From = "FROM " + filter.Source + " " + GetQueryJoins(filter.Fields);
            string totalFilter = filter.ConstantFilter + " " + filter.Filter;
            string FilterString = string.IsNullOrWhiteSpace(Filter) ? totalFilter : totalFilter + " " + (string.IsNullOrWhiteSpace(totalFilter) ? "" : " AND") + " " + Filter;
            string Where = string.IsNullOrWhiteSpace(FilterString) ? "" : "WHERE " + FilterString;
            string GroupBy = isGrouped ? ("GROUP BY " + string.Join(", ", filter.Fields.FindAll(x => x.GroupFunction == GroupFunction.Count).Select(item => item.FullName))) : "";
            string OrderBy;
            if (isGrouped)
            {
                OrderBy = "ORDER BY " + (!filter.Source.Contains('(') ? filter.Source + "." : string.Empty) + (filter.Fields.FirstOrDefault(x => x.GroupFunction == GroupFunction.Count)?.FullName ?? "ID") + " ASC";
            }
            if (filter.SortedFieldNames.Count > 0)
            {
                List<string> fieldSorting = new List<string>();
                foreach (var f in filter.Fields)
                {
                    if (f.IsSortedBy)
                    {
                        // Removing "Calls AS " leaves only the alias as qualifier, so Source
                        // "Calls AS c" gives "c.Duration ASC"; grouped queries and sources with
                        // "(" stay unqualified.
                        fieldSorting.Add((isGrouped || filter.Source.Contains('(') ? "" : filter.Source.Replace("Calls AS ", string.Empty) + ".") + f.ShortName + " " + (f.SortDirection == SortDirection.Asc ? "ASC" : "DESC"));
                    }
                }
                fieldSorting.Reverse();
                OrderBy = "ORDER BY " + string.Join(",", fieldSorting);
            }
            else
            {
                // With no sorted field, a grouped query orders by the first Count field's
                // FullName, and an ungrouped one by ID or alias.ID, again after stripping "Calls
                // AS ".
                OrderBy = "ORDER BY " + (isGrouped ? filter.Fields.First(x => x.GroupFunction == GroupFunction.Count).FullName : filter.Source.Contains('(') ? "ID" : filter.Source.Replace("Calls AS ", string.Empty) + ".ID") + " ASC";
            }

            string pos = start != null ? string.Format("OFFSET {0} ROWS", start.Value) : "";
            string rlimit = start != null && stop != null ? string.Format("FETCH NEXT {0} ROWS ONLY", stop.Value) : "";

            return Header + " " + Fields + " " + From + " " + Where + " " + GroupBy + " " + OrderBy + " " + pos + " " + rlimit;
        }

        /// <summary>
        /// Each field's FullName is a key into the viCallsFields resources, and the stored value is
        /// the SQL expression that gets emitted. Grouped mode wraps that expression in the field's
        /// group-function text; ungrouped mode applies FormatTemplate exactly as GetQuery does.
        /// </summary>
        private static string GetQueryFields(IEnumerable<FilterViewField> fields, bool isGrouped)
        {
            var currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            StringBuilder sb = new StringBuilder();
            foreach (var item in fields)
            {
                // ResourceManager.GetString returns null when the key is absent, so the key set in
                // viCallsFields must cover every field that can be included.
                string val = viCallsFields.ResourceManager.GetString(item.FullName);
                if (isGrouped)
                {
                    sb.Append(item.GetGroupFunction().GetText() + "(" + val + ") AS " + item.ShortName + ",");
                }
                else
                {
                    sb.Append((string.IsNullOrWhiteSpace(item.FormatTemplate) ? val : ("FORMAT(" + val + ",'" + item.FormatTemplate + "', '" + currentCulture.Name + "')")) + " AS " + item.ShortName + ",");
                }
            }
            // Drops the trailing comma left by the loop. With no fields the builder is empty and
            // Remove throws ArgumentOutOfRangeException, so callers must include at least one
            // field.
            sb.Remove(sb.Length - 1, 1);
            return sb.ToString();
        }
        
        /// <summary>
        /// Each field is looked up under two keys, FullName and FullName plus "2", so one field can
        /// pull in up to two joins. The shared set keeps the first occurrence of each join text, so
        /// two fields that map to the same join emit it once, in first-seen order.
        /// </summary>
        private static string GetQueryJoins(IEnumerable<FilterViewField> fields)
        {
            StringBuilder sb = new StringBuilder();
            HashSet<string> usedJoins = new HashSet<string>();
            foreach (var item in fields)
            {
                AddJoinString(item.FullName, sb, usedJoins);
                AddJoinString(item.FullName + "2", sb, usedJoins);
            }
            return sb.ToString();
        }

        private static void AddJoinString(string fieldName, StringBuilder builder, HashSet<string> usedJoins)
        {
            // Fields without a join entry get null or empty from the resources and add nothing.
            string joinString = viCallsJoins.ResourceManager.GetString(fieldName);
            if (string.IsNullOrEmpty(joinString) == true)
            {
                return;
            }
            if (usedJoins.Contains(joinString) == false)
            {
                usedJoins.Add(joinString);
                builder.AppendFormat("{0} ", joinString);
            }
        }

        /// <summary>
        /// Doubles single quotes so the value stays inside one T-SQL quoted literal: O'Neil becomes
        /// O''Neil. Null passes through as null, and string concatenation then treats it as empty.
        /// </summary>
        private static string EscapeLiteral(string value)
        {
            return value?.Replace("'", "''");
        }

        /// <summary>
        /// Parses the text as an int and prints it back with the invariant culture, so " +42 "
        /// becomes "42". Non-numeric text throws FormatException, and values outside the int range
        /// throw OverflowException.
        /// </summary>
        private static string IntegerLiteral(string value)
        {
            return int.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Normalizes every item, so "1, 2,3" becomes "1,2,3"; an empty item, as in "1,,2", fails
        /// to parse and throws.
        /// </summary>
        private static string IntegerListLiteral(IEnumerable<string> values)
        {
            return string.Join(",", values.Select(IntegerLiteral));
        }

        /// <summary>
        /// Uses the invariant culture with a comma taken as the decimal mark, so "12.5" and "12,5"
        /// are both read as twelve and a half.
        /// </summary>
        private static string DecimalLiteral(string value)
        {
            // After the replacement a comma can never act as a thousands separator: "1,234"
            // becomes 1.234, and "1,234.5" turns into "1.234.5" and throws FormatException.
            return decimal.Parse(value.Replace(',', '.'), NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Column names and CLR type names, such as "System.Int32", go into parallel lists at the
        /// same index, and each row is stored as its ItemArray in column order. RowsGroup and
        /// RowsSort start empty for the caller to fill.
        /// </summary>
        public static DisplayViewModel ToDisplayViewModel(this DataTable data)
        {
            var model = new DisplayViewModel();
            model.RowsID = new List<string>();
            model.Rows = new List<object[]>();
            model.RowsType = new List<string>();
            model.RowsGroup = new Dictionary<string, string>();
            model.RowsSort = new Dictionary<string, bool>();

            foreach (DataColumn item in data.Columns)
            {
                model.RowsID.Add(item.ColumnName);
                model.RowsType.Add(item.DataType.ToString());
            }
            foreach (DataRow item in data.Rows)
            {
                model.Rows.Add(item.ItemArray);
            }
            return model;
        }

        /// <summary>
        /// Matching is exact and case-sensitive; any other text, including null or "calls", falls
        /// back to Calls.
        /// </summary>
        public static ViewTypeModel ToViewTypeModel(this string str)
        {
            if (str == "Calls")
            {
                return ViewTypeModel.Calls;
            }
            if (str == "Services")
            {
                return ViewTypeModel.Services;
            }
            if (str == "IPTraffic")
            {
                return ViewTypeModel.IPTraffic;
            }
            if (str == "ProviderDetalization")
            {
                return ViewTypeModel.ProviderDetalization;
            }
            return ViewTypeModel.Calls;
        }

        /// <summary>
        /// Copies the model's settings onto the given field and returns that same instance. A Count
        /// grouping forces Visible on, so the column used for grouping is shown even when the model
        /// hides it.
        /// </summary>
        public static FilterViewField UpdateFilterViewField(this ViewFieldModel model, FilterViewField field)
        {
            field.Visible = model.Grouping == GroupFunction.Count? true : model.Visible;
            field.IsSortedBy = model.SortedBy;
            field.SetGroupFunction(model.Grouping);
            field.SortDirection = model.SortedDirection;

            return field;
        }

        /// <summary>
        /// Flattens every view into one list in a fixed order: own grouped views in dictionary
        /// enumeration order, own ungrouped views, standard views, shared views, then for each
        /// OtherViews entry its grouped and then its ungrouped views. Duplicates are kept.
        /// </summary>
        public static List<ViewModel> ToViewsForExport(this ViewsCollector vc)
        {
            List<ViewModel> result = new List<ViewModel>();

            foreach(var item in vc.YourViews.Groups)
            {
                result.AddRange(item.Value);
            }
            result.AddRange(vc.YourViews.WithoutGroups);
            result.AddRange(vc.StandartViews);
            result.AddRange(vc.SharedViews);

            foreach(var item in vc.OtherViews)
            {
                foreach(var group in item.Value.Groups)
                {
                    result.AddRange(group.Value);
                }
                result.AddRange(item.Value.WithoutGroups);
            }
            return result;
        }

        /// <summary>
        /// The unseparated date part (year, month, day run together) is read by SQL Server the same
        /// way under any language or date-format setting. The field is public and mutable, and all
        /// three period methods read it at call time.
        /// </summary>
        public static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";
        /// <summary>
        /// Returns a CallDateTime condition for the chosen period, or an empty string for NoFilter,
        /// unknown values or missing inputs. Relative periods pass GETDATE() plus a unit letter (d,
        /// w, m, y) and an offset (0 for current, -1 for previous) to dbo.DateFromInterval and
        /// dbo.DateToInterval, so the window comes from the database server's clock, not the web
        /// server's.
        /// </summary>
        public static string ToSql_Calls(this CallsViewPeriod period, int? Year, int? Month, DateTime? From, DateTime? To)
        {
            switch (period)
            {
                case CallsViewPeriod.NoFilter:
                    {
                        break;
                    }
                case CallsViewPeriod.Today:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'d',0) AND dbo.DateToInterval(GETDATE(),'d',0)";
                    }
                case CallsViewPeriod.Yesterday:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'d',-1) AND dbo.DateToInterval(GETDATE(),'d',-1)";
                    }
                case CallsViewPeriod.ThisWeek:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'w',0) AND dbo.DateToInterval(GETDATE(),'w',0)";
                    }
                case CallsViewPeriod.LastWeek:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'w',-1) AND dbo.DateToInterval(GETDATE(),'w',-1)";
                    }
                case CallsViewPeriod.ThisMonth:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'m',0) AND dbo.DateToInterval(GETDATE(),'m',0)";
                    }
                case CallsViewPeriod.LastMonth:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'m',-1) AND dbo.DateToInterval(GETDATE(),'m',-1)";
                    }
                case CallsViewPeriod.ThisYear:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'y',0) AND dbo.DateToInterval(GETDATE(),'y',0)";
                    }
                case CallsViewPeriod.LastYear:
                    {
                        return "CallDateTime BETWEEN dbo.DateFromInterval(GETDATE(),'y',-1) AND dbo.DateToInterval(GETDATE(),'y',-1)";
                    }
                case CallsViewPeriod.SelectedMonth:
                    {
                        if (Year == null || Month == null) return "";
                        // An invalid Year or Month, such as Month 13, makes the DateTime
                        // constructor throw ArgumentOutOfRangeException instead of yielding an
                        // empty filter.
                        DateTime start = new DateTime(Year.Value, Month.Value, 1);
                        // DaysInMonth takes leap years into account, so a leap-year February ends
                        // on day 29 at 23:59:59, which the inclusive BETWEEN then covers.
                        DateTime end = new DateTime(start.Year, start.Month, DateTime.DaysInMonth(start.Year, start.Month), 23, 59, 59);
                        return "CallDateTime BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.SelectedYear:
                    {
                        if (Year == null) return "";
                        DateTime start = new DateTime(Year.Value, 1, 1);
                        DateTime end = new DateTime(Year.Value, 12, 31, 23, 59, 59);
                        return "CallDateTime BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.Custom:
                    {
                        if (From == null && To == null) return "";
                        // Custom bounds are open-ended: only From gives ">=", only To gives "<=",
                        // and both give an inclusive BETWEEN.
                        if (From!=null && To==null) return "CallDateTime >= '" + From.Value.ToString(DateTimeISOFormat) + "'";
                        if (From == null && To != null) return "CallDateTime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
                        return "CallDateTime BETWEEN '" + From.Value.ToString(DateTimeISOFormat) + "' AND '" + To.Value.ToString(DateTimeISOFormat) + "'";
                    }
                default:
                    break;
            }
            return string.Empty;
        }

        /// <summary>
        /// Same periods and rules as ToSql_Calls, applied to the StartDatetime column.
        /// </summary>
        public static string ToSql_IP(this CallsViewPeriod period, int? Year, int? Month, DateTime? From, DateTime? To)
        {
            switch (period)
            {
                case CallsViewPeriod.NoFilter:
                    {
                        break;
                    }
                case CallsViewPeriod.Today:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'d',0) AND dbo.DateToInterval(GETDATE(),'d',0)";
                    }
                case CallsViewPeriod.Yesterday:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'d',-1) AND dbo.DateToInterval(GETDATE(),'d',-1)";
                    }
                case CallsViewPeriod.ThisWeek:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'w',0) AND dbo.DateToInterval(GETDATE(),'w',0)";
                    }
                case CallsViewPeriod.LastWeek:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'w',-1) AND dbo.DateToInterval(GETDATE(),'w',-1)";
                    }
                case CallsViewPeriod.ThisMonth:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'m',0) AND dbo.DateToInterval(GETDATE(),'m',0)";
                    }
                case CallsViewPeriod.LastMonth:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'m',-1) AND dbo.DateToInterval(GETDATE(),'m',-1)";
                    }
                case CallsViewPeriod.ThisYear:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'y',0) AND dbo.DateToInterval(GETDATE(),'y',0)";
                    }
                case CallsViewPeriod.LastYear:
                    {
                        return "StartDatetime BETWEEN dbo.DateFromInterval(GETDATE(),'y',-1) AND dbo.DateToInterval(GETDATE(),'y',-1)";
                    }
                case CallsViewPeriod.SelectedMonth:
                    {
                        if (Year == null || Month == null) return "";
                        DateTime start = new DateTime(Year.Value, Month.Value, 1);
                        DateTime end = new DateTime(start.Year, start.Month, DateTime.DaysInMonth(start.Year, start.Month), 23, 59, 59);
                        return "StartDatetime BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.SelectedYear:
                    {
                        if (Year == null) return "";
                        DateTime start = new DateTime(Year.Value, 1, 1);
                        DateTime end = new DateTime(Year.Value, 12, 31, 23, 59, 59);
                        return "StartDatetime BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.Custom:
                    {
                        if (From == null && To == null) return "";
                        if (From != null && To == null) return "StartDatetime >= '" + From.Value.ToString(DateTimeISOFormat) + "'";
                        if (From == null && To != null) return "StartDatetime <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
                        return "StartDatetime BETWEEN '" + From.Value.ToString(DateTimeISOFormat) + "' AND '" + To.Value.ToString(DateTimeISOFormat) + "'";
                    }
                default:
                    break;
            }
            return string.Empty;
        }

        /// <summary>
        /// Same periods and rules as ToSql_Calls, applied to the RecDate column.
        /// </summary>
        public static string ToSql_Service(this CallsViewPeriod period, int? Year, int? Month, DateTime? From, DateTime? To)
        {
            switch (period)
            {
                case CallsViewPeriod.NoFilter:
                    {
                        break;
                    }
                case CallsViewPeriod.Today:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'d',0) AND dbo.DateToInterval(GETDATE(),'d',0)";
                    }
                case CallsViewPeriod.Yesterday:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'d',-1) AND dbo.DateToInterval(GETDATE(),'d',-1)";
                    }
                case CallsViewPeriod.ThisWeek:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'w',0) AND dbo.DateToInterval(GETDATE(),'w',0)";
                    }
                case CallsViewPeriod.LastWeek:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'w',-1) AND dbo.DateToInterval(GETDATE(),'w',-1)";
                    }
                case CallsViewPeriod.ThisMonth:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'m',0) AND dbo.DateToInterval(GETDATE(),'m',0)";
                    }
                case CallsViewPeriod.LastMonth:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'m',-1) AND dbo.DateToInterval(GETDATE(),'m',-1)";
                    }
                case CallsViewPeriod.ThisYear:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'y',0) AND dbo.DateToInterval(GETDATE(),'y',0)";
                    }
                case CallsViewPeriod.LastYear:
                    {
                        return "RecDate BETWEEN dbo.DateFromInterval(GETDATE(),'y',-1) AND dbo.DateToInterval(GETDATE(),'y',-1)";
                    }
                case CallsViewPeriod.SelectedMonth:
                    {
                        if (Year == null || Month == null) return "";
                        DateTime start = new DateTime(Year.Value, Month.Value, 1);
                        DateTime end = new DateTime(start.Year, start.Month, DateTime.DaysInMonth(start.Year, start.Month), 23, 59, 59);
                        return "RecDate BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.SelectedYear:
                    {
                        if (Year == null) return "";
                        DateTime start = new DateTime(Year.Value, 1, 1);
                        DateTime end = new DateTime(Year.Value, 12, 31, 23, 59, 59);
                        return "RecDate BETWEEN '" + start.ToString(DateTimeISOFormat) + "' AND '" + end.ToString(DateTimeISOFormat) + "'";
                    }
                case CallsViewPeriod.Custom:
                    {
                        if (From == null && To == null) return "";
                        if (From != null && To == null) return "RecDate >= '" + From.Value.ToString(DateTimeISOFormat) + "'";
                        if (From == null && To != null) return "RecDate <= '" + To.Value.ToString(DateTimeISOFormat) + "'";
                        return "RecDate BETWEEN '" + From.Value.ToString(DateTimeISOFormat) + "' AND '" + To.Value.ToString(DateTimeISOFormat) + "'";
                    }
                default:
                    break;
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns a condition on the calling side of a call. For a non-admin with departments, one
        /// query per department collects the IDs of their abonents into a FromAbonentID
        /// restriction. Auto, ExternalNumber and List append that restriction with AND; the other
        /// types return only their own condition. For example, department abonents 10 and 11 with
        /// Auto text "12%" give "NumberA LIKE N'12%' AND (FromAbonentID IN (10,11))".
        /// </summary>
        public static string SourceToSql(this CallsSourceDestinationType type, string text, bool IsAdmin, List<int> depts)
        {
            if (string.IsNullOrWhiteSpace(text) & IsAdmin) return "";
            string result = "";
            string con = "";
            // A null depts list skips both the lookup and the restriction, so no Abonents query is
            // made.
            if (!IsAdmin && depts != null)
            {
                List<int> deptsl = new List<int>();
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    foreach (var item in depts)
                    {
                        // Department IDs are ints, so formatting them into the text gives plain
                        // numbers. Each reader is disposed before the next query runs on the same
                        // open connection.
                        using (var reader = MSSQL.NewQuery(connection, string.Format("select ID from Abonents where DepartmentID={0} ORDER BY ID", item)).ExecuteReader())
                        {
                            deptsl.AddRange(MSSQL.GetList<Abonent>(reader).Select(abonent => abonent.ID));
                        }
                    }
                }
                // When the departments have no abonents the restriction stays empty, and con below
                // stays empty too.
                if (deptsl.Count > 0)
                {
                    result = "(FromAbonentID IN (" + string.Join(",", deptsl) + "))";
                }
            }

            con = string.IsNullOrWhiteSpace(result) ? "" : "AND";
            result = (IsAdmin || string.IsNullOrWhiteSpace(result)) ? "" : result;
            // A non-admin with blank text gets only the department restriction, or an empty string
            // when there is none.
            if (string.IsNullOrWhiteSpace(text) && !IsAdmin) return result;

            switch (type)
            {
                case CallsSourceDestinationType.Auto:
                    // The text is used as a LIKE pattern, so any % or _ it contains act as
                    // wildcards; only quotes are escaped.
                    return "NumberA LIKE N'" + EscapeLiteral(text) + "' " + con + " " + result;
                case CallsSourceDestinationType.Gateway:
                    return GatewaysToSql(text, "Originator");
                case CallsSourceDestinationType.NumberIP:
                    // NumberIP and List match exact values: "a,b" becomes "IN (N'a',N'b')". Items
                    // are not trimmed, so spaces after commas stay part of each value.
                    return "Originator IN (" + string.Join(",", text.Split(',').Select(x => "N'" + EscapeLiteral(x) + "'").ToArray()) + ")";
                case CallsSourceDestinationType.ExternalNumber:
                    return "CLID LIKE N'" + EscapeLiteral(text) + "' " + con + " " + result;
                case CallsSourceDestinationType.Abonent:
                    // Abonent IDs are re-printed through IntegerListLiteral, so non-numeric text
                    // throws here.
                    return "FromAbonentID IN (" + IntegerListLiteral(text.Split(',')) + ")";
                case CallsSourceDestinationType.Group:
                    return GroupsToSql(text, "FromAbonentID");
                case CallsSourceDestinationType.List:
                    return "NumberA IN (" + string.Join(",", text.Split(',').Select(x => "N'" + EscapeLiteral(x) + "'").ToArray()) + ") " + con + " " + result;
                default:
                    return result;
            }
        }

        /// <summary>
        /// Mirrors SourceToSql for the called side, using ToAbonentID, NumberB, Terminator and
        /// Dialnumber, with the same admin, blank-text and restriction rules.
        /// </summary>
        public static string DestinationToSql(this CallsSourceDestinationType type, string text, bool IsAdmin, List<int> depts)
        {
            if (string.IsNullOrWhiteSpace(text) & IsAdmin) return "";
            string result = "";
            string con = "";
            if (!IsAdmin && depts != null)
            {
                List<int> deptsl = new List<int>();
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    foreach (var item in depts)
                    {
                        using (var reader = MSSQL.NewQuery(connection, string.Format("select ID from Abonents where DepartmentID={0} ORDER BY ID", item)).ExecuteReader())
                        {
                            deptsl.AddRange(MSSQL.GetList<Abonent>(reader).Select(abonent => abonent.ID));
                        }
                    }
                }
                if (deptsl.Count > 0)
                {
                    result = "(ToAbonentID IN (" + string.Join(",", deptsl) + "))";
                }
            }

            con = string.IsNullOrWhiteSpace(result) ? "" : "AND";
            result = (IsAdmin || string.IsNullOrWhiteSpace(result)) ? "" : result;
            if (string.IsNullOrWhiteSpace(text) && !IsAdmin) return result;

            switch (type)
            {
                case CallsSourceDestinationType.Auto:
                    return "NumberB LIKE N'" + EscapeLiteral(text) + "' " + con + " " + result;
                case CallsSourceDestinationType.Gateway:
                    return GatewaysToSql(text, "Terminator");
                case CallsSourceDestinationType.NumberIP:
                    return "Terminator IN (" + string.Join(",", text.Split(',').Select(x => "N'" + EscapeLiteral(x) + "'").ToArray()) + ")";
                case CallsSourceDestinationType.ExternalNumber:
                    return "Dialnumber LIKE N'" + EscapeLiteral(text) + "' " + con + " " + result;
                case CallsSourceDestinationType.Abonent:
                    return "ToAbonentID IN (" + IntegerListLiteral(text.Split(',')) + ")";
                case CallsSourceDestinationType.Group:
                    return GroupsToSql(text, "ToAbonentID");
                case CallsSourceDestinationType.List:
                    return "NumberB IN (" + string.Join(",", text.Split(',').Select(x => "N'" + EscapeLiteral(x) + "'").ToArray()) + ") " + con + " " + result;
                default:
                    return result;
            }
        }

        /// <summary>
        /// Maps a stored connector code to its SQL keyword: 1 gives OR, 2 gives AND, 3 gives AND
        /// NOT, and any other value gives an empty string.
        /// </summary>
        public static string ToSql(this int i)
        {
            switch (i)
            {
                case 1:
                    {
                        return "OR";
                    }
                case 2:
                    {
                        return "AND";
                    }
                case 3:
                    {
                        return "AND NOT";
                    }
                default:
                    {
                        return "";
                    }
            }
        }

        /// <summary>
        /// Null or empty lists give an empty string, meaning no condition, and the int values are
        /// joined directly. The CallDirection, CallType, RecType, ReleaseCause, Categories,
        /// Services and Protocols helpers below follow the same rule for their own columns.
        /// </summary>
        public static string PbxToSql(this List<int> list)
        {
            if(list==null || list.Count==0)
            {
                return "";
            }
            return "PbxId IN (" + string.Join(",", list) + ")";
        }

        public static string CallDirectionToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "CallDirection IN (" + string.Join(",", list) + ")";
        }

        public static string CallTypeToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "CallType IN (" + string.Join(",", list) + ")";
        }

        public static string RecTypeToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "RecType IN (" + string.Join(",", list) + ")";
        }

        public static string ReleaseCauseToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "ReleaseCause IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// A blank value means no filter; otherwise the text is escaped and used as a LIKE pattern
        /// on ToTelephone, and FromCitySql and AuthCodeToSql do the same for their columns.
        /// </summary>
        public static string ToCitySql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "ToTelephone LIKE N'" + EscapeLiteral(str) + "'";
        }

        public static string FromCitySql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "FromTelephone LIKE N'" + EscapeLiteral(str) + "'";
        }

        public static string AuthCodeToSql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "AuthCode LIKE N'" + EscapeLiteral(str) + "'";
        }

        public static string CategoriesToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "CategoryID IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// Either bound may be blank: "10,5" with a blank upper bound gives "Cost &gt;= 10.5", and
        /// both filled give an inclusive BETWEEN. Unparsable text throws FormatException from
        /// DecimalLiteral.
        /// </summary>
        public static string CostFromToToSql(this string from, string to)
        {
            if (string.IsNullOrWhiteSpace(from) && string.IsNullOrWhiteSpace(to))
            {
                return "";
            }
            if (!string.IsNullOrWhiteSpace(from) && string.IsNullOrWhiteSpace(to))
            {
                return "Cost >= " + DecimalLiteral(from);
            }
            if (string.IsNullOrWhiteSpace(from) && !string.IsNullOrWhiteSpace(to))
            {
                return "Cost <= " + DecimalLiteral(to);
            }
            return "Cost BETWEEN " + DecimalLiteral(from) + " AND " + DecimalLiteral(to);
        }

        /// <summary>
        /// The day type is computed by dbo.ab_f_getDayType from each row's CallDateTime, and the
        /// result is compared with the listed codes.
        /// </summary>
        public static string DayTypesToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "dbo.ab_f_getDayType(CallDateTime) IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// The efrom and eto flags say which bounds are in use, and a disabled bound is ignored
        /// whatever its value. With from=30, to=120 and both flags set the result is "CallSeconds
        /// BETWEEN 30 AND 120".
        /// </summary>
        public static string CallDurationToSql(this int from, int to, bool efrom, bool eto)
        {
            if (!efrom && !eto)
            {
                return "";
            }
            if (efrom && !eto)
            {
                return String.Format("CallSeconds >= {0}", from);
            }
            if (!efrom && eto)
            {
                return String.Format("CallSeconds <= {0}", to);
            }
            return string.Format("CallSeconds BETWEEN {0} AND {1}", from, to);
        }

        /// <summary>
        /// Same flag rules as CallDurationToSql, applied to RingTimeSeconds.
        /// </summary>
        public static string RingDurationToSql(this int from, int to, bool efrom, bool eto)
        {
            if (!efrom && !eto)
            {
                return "";
            }
            if (efrom && !eto)
            {
                return String.Format("RingTimeSeconds >= {0}", from);
            }
            if (!efrom && eto)
            {
                return String.Format("RingTimeSeconds <= {0}", to);
            }
            return string.Format("RingTimeSeconds BETWEEN {0} AND {1}", from, to);
        }

        /// <summary>
        /// The times stay text and are parsed by the database function dbo.TIMEVALUE; only quotes
        /// are escaped here, and the flags choose which bounds apply.
        /// </summary>
        public static string DayTimeToSql(this string from, string to, bool efrom, bool eto)
        {
            if (!efrom && !eto)
            {
                return "";
            }
            if (efrom && !eto)
            {
                return "CallTime >= dbo.TIMEVALUE('" + EscapeLiteral(from) + "')";
            }
            if (!efrom && eto)
            {
                return "CallTime <= dbo.TIMEVALUE('" + EscapeLiteral(to) + "')";
            }
            return "CallTime BETWEEN dbo.TIMEVALUE('" + EscapeLiteral(from) + "') AND dbo.TIMEVALUE('" + EscapeLiteral(to) + "')";
        }
        /// <summary>
        /// Builds an equality test on one abonent ID; the text must parse as an int, or
        /// IntegerLiteral throws.
        /// </summary>
        public static string AbonentToSql(this string ab)
        {
            if (string.IsNullOrWhiteSpace(ab))
            {
                return "";
            }
            return "AbonentID=" + IntegerLiteral(ab);
        }

        public static string ServicesToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "ServiceID IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// The address text is converted by dbo.[IPAddressToInteger] on the server and compared
        /// with the SrcIP column; DestinationIPToSql does the same for DstIP.
        /// </summary>
        public static string SourceIPToSql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "SrcIP=dbo.[IPAddressToInteger]('" + EscapeLiteral(str) + "')";
        }

        public static string DestinationIPToSql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "DstIP=dbo.[IPAddressToInteger]('" + EscapeLiteral(str) + "')";
        }
        /// <summary>
        /// A comma-separated port list is normalized item by item, so " 80, 443" becomes "SrcPort
        /// IN (80,443)"; DestinationPortToSql does the same for DstPort.
        /// </summary>
        public static string SourcePortToSql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "SrcPort IN (" + IntegerListLiteral(str.Split(',')) + ")";
        }

        public static string DestinationPortToSql(this string str)
        {
            if (string.IsNullOrWhiteSpace(str))
            {
                return "";
            }
            return "DstPort IN (" + IntegerListLiteral(str.Split(',')) + ")";
        }

        public static string ProtocolsToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "";
            }
            return "Protocol IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// Unlike the optional filters above, an empty allowance is not dropped: it yields "NodeID
        /// = -1", which narrows the result instead of widening it. AllowedPbxToSql does the same
        /// for PbxId.
        /// </summary>
        public static string AllowedNodesToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "NodeID = -1";
            }
            return "NodeID IN (" + string.Join(",", list) + ")";
        }

        public static string AllowedPbxToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "PbxId = -1";
            }
            return "PbxId IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// The two tests are joined by a bare OR, so callers must parenthesize the fragment before
        /// combining it with AND, because AND binds tighter. For example, [1,2] gives
        /// "FromDepartment IN (1,2) OR ToDepartment IN (1,2)".
        /// </summary>
        public static string AllowedDepartmentsToSql(this List<int> list)
        {
            if (list == null || list.Count == 0)
            {
                return "FromDepartment = -1 OR ToDepartment = -1";
            }
            return "FromDepartment IN (" + string.Join(",", list) + ") OR ToDepartment IN (" + string.Join(",", list) + ")";
        }

        /// <summary>
        /// With a comma, empty items are dropped and each remaining item becomes a LIKE test; these
        /// are ORed inside parentheses, so "gw1,gw2" gives "(Originator LIKE N'gw1' OR Originator
        /// LIKE N'gw2')". Without a comma, a single unparenthesized LIKE is returned.
        /// </summary>
        public static string GatewaysToSql(this string text, string Begin)
        {
            if (text.Contains(","))
            {
                return "(" + string.Join(" OR ", text.Split(new String[] { "," }, StringSplitOptions.RemoveEmptyEntries).Select(x => Begin+" LIKE N'" + EscapeLiteral(x) + "'").ToArray()) + ")";
            }
            return Begin+" LIKE N'" + EscapeLiteral(text) + "'";
        }

        /// <summary>
        /// Each department ID expands to a membership test against dbo.ab_getabonentsfordepartment,
        /// and several IDs are ORed inside parentheses. Every item must parse as an int, so an item
        /// made only of spaces throws.
        /// </summary>
        public static string GroupsToSql(this string text, string Begin)
        {
            if (text.Contains(","))
            {
                return "(" + string.Join(" OR ", text.Split(new String[] { "," }, StringSplitOptions.RemoveEmptyEntries).Select(x => Begin + " IN (SELECT ID FROM dbo.ab_getabonentsfordepartment(" + IntegerLiteral(x) + "))").ToArray()) + ")";
            }
            return Begin + " IN (SELECT ID FROM dbo.ab_getabonentsfordepartment(" + IntegerLiteral(text) + "))";
        }
    }
}
