/*
 * Builds SQL from FilterGridView views made by TariscopeViewCreator and compares the text once
 * whitespace is flattened. It covers filtering, sorting, paging, grouping, the filter fragments
 * made from period, source/destination, cost and node choices, and the duplicate search. That
 * search reads a saved view from an XML file under the views root path.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Tests
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Threading;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
    using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
    using Xunit;

    public class TariscopeViewQueryTests
    {
        /// <summary>
        /// Collapses every run of whitespace to one space so assertions do not depend on how the
        /// query text is laid out.
        /// </summary>
        private static string Flat(string sql) => Regex.Replace(sql, @"\s+", " ").Trim();

        /// <summary>
        /// Sorts the view the way the manager's Read does before it asks for the query.
        /// </summary>
        private static void SortBy(FilterGridView view, string field, bool ascending)
        {
            var f = view.Fields.First(x => x.FullName == field);
            f.IsSortedBy = true;
            f.SortDirection = ascending ? SortDirection.Asc : SortDirection.Desc;
            // SortedFieldNames keeps the order in which fields were sorted, which decides the
            // ORDER BY order.
            view.SortedFieldNames.Add(f.FullName);
        }

        [Fact]
        public void CallsViewPageIsFilteredSortedAndPaged()
        {
            // The query embeds the current culture name in FORMAT, so it is pinned here to make
            // the expected text fixed.
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US");
            // The base filter given at creation is joined with AND to the filter passed to
            // GetQuery; the last argument is the TOP row limit.
            var view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, "PBXID IN (1,2)", 500);
            SortBy(view, "CallDateTime", true);
            SortBy(view, "Cost", false);

            // start gives the OFFSET and stop the FETCH count, so start 40 and stop 20 return rows
            // 41 to 60.
            string sql = Flat(view.GetQuery("CallSeconds >= 10", start: 40, stop: 20));

            Assert.StartsWith("SELECT ID AS ID, PBXID AS PBXID, FORMAT(CallDateTime,'g', 'en-US') AS CallDateTime,", sql);
            // With paging the TOP limit is dropped.
            Assert.DoesNotContain("TOP(", sql);
            Assert.DoesNotContain(" NodeId", sql);
            // CallDateTime was sorted first and Cost second, yet Cost leads the ORDER BY, so the
            // field sorted last comes first.
            Assert.EndsWith("FROM viCalls WHERE PBXID IN (1,2) AND CallSeconds >= 10 ORDER BY viCalls.Cost DESC,viCalls.CallDateTime ASC OFFSET 40 ROWS FETCH NEXT 20 ROWS ONLY", sql);

            // With no filter, no sort and no paging there is no WHERE, TOP(500) applies, and rows
            // are ordered by ID ascending.
            string first = Flat(TariscopeViewCreator.CreateView(ViewTypeModel.Calls, "", 500).GetQuery());
            Assert.StartsWith("SELECT TOP(500) ID AS ID,", first);
            Assert.EndsWith("FROM viCalls ORDER BY viCalls.ID ASC", first);
        }

        [Fact]
        public void GroupedViewCountsByTheGroupingField()
        {
            var view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, "", 0);
            // Hiding every other field and clearing AlwaysInclude leaves only the two grouped
            // columns in the SELECT.
            view.Fields.ForEach(x => x.Visible = x.FullName == "FromAbonent" || x.FullName == "Cost");
            view.Fields.ForEach(x => x.AlwaysInclude = false);
            view.Fields.First(x => x.FullName == "FromAbonent").SetGroupFunction(GroupFunction.Count);
            view.Fields.First(x => x.FullName == "Cost").SetGroupFunction(GroupFunction.Sum);

            string sql = Flat(view.GetQuery());

            // The counted field becomes the GROUP BY and default sort key, while the summed field
            // is aggregated.
            Assert.Equal("SELECT SUM(Cost) AS Cost, COUNT(FromAbonent) AS FromAbonent FROM viCalls GROUP BY FromAbonent ORDER BY viCalls.FromAbonent ASC", sql);
        }

        [Fact]
        public void FilterFragmentsKeepValuesInsideTheirLiterals()
        {
            // A selected month spans from its first day at midnight to its last day at 23:59:59,
            // so a leap-year February ends on the 29th.
            Assert.Equal("CallDateTime BETWEEN '20240201 00:00:00' AND '20240229 23:59:59'",
                CallsViewPeriod.SelectedMonth.ToSql_Calls(2024, 2, null, null));
            Assert.Equal("RecDate >= '20240105 08:30:00'",
                CallsViewPeriod.Custom.ToSql_Service(null, null, new DateTime(2024, 1, 5, 8, 30, 0), null));
            // The value becomes an N-prefixed literal with its quote doubled and its % wildcard
            // kept.
            Assert.Equal("NumberA LIKE N'O''Neil%'", CallsSourceDestinationType.Auto.SourceToSql("O'Neil%", true, null).Trim());
            // A comma-separated list becomes one LIKE per item joined by OR inside parentheses,
            // each quote doubled.
            Assert.Equal("(Terminator LIKE N'gw1' OR Terminator LIKE N'gw''2')", CallsSourceDestinationType.Gateway.DestinationToSql("gw1,gw'2", true, null));
            // An abonent source that is not a list of numbers is rejected with FormatException
            // instead of being put into the SQL.
            Assert.Throws<FormatException>(() => CallsSourceDestinationType.Abonent.SourceToSql("1,2 OR 1=1", true, null));
            Assert.Equal("Cost BETWEEN 1.5 AND 10", "1.5".CostFromToToSql("10"));
            // An empty node list yields a test against -1 instead of an empty IN list.
            Assert.Equal("NodeID = -1", new List<int>().AllowedNodesToSql());
        }

        [Fact]
        public void DuplicateSearchKeepsTheViewFilterInsideTheChosenMonth()
        {
            // A fresh temporary root holds an owner folder, so the manager finds the saved view by
            // owner and name.
            string root = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(root, "u1"));
            Settings.TariscopeSettings.RootViewsPath = root;
            var view = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, "PBXID=1 OR PBXID=2", 0);
            QuataRo.Shared.Extensions.Serializer.ToXmlFile(view, System.IO.Path.Combine(root, "u1", "Two.xml"));

            string sql = new TariscopeViewsManager().BuildSQLForFindDublicates(true, 2024, 2, 0, 0, 1,
                new ViewModel { Name = "Two", OwnerName = "u1", OwnerType = ViewOwnerModel.Your }, null);

            // The view's own filter is parenthesised so its OR stays inside. The month is a
            // half-open range up to the first of the next month.
            Assert.Equal("(PBXID=1 OR PBXID=2) AND (CallDateTime>='20240201' AND CallDateTime<'20240301')", sql);
        }
    }
}
