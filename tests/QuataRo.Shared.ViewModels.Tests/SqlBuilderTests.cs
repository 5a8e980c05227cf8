/*
 * Fixes the exact SQL that FilterGridView builds. Only visible fields are selected, each by its
 * full name aliased to its short name. The constant filter and the user filter are bracketed and
 * joined with AND, and the default order is the first field. The row limit, paging, sorting and
 * grouping each change the statement.
 */
using System.Data;
using QuataRo.Shared.ViewModels;
using Xunit;

public class SqlBuilderTests
{
    private static FilterGridView View()
    {
        var view = new FilterGridView { Source = "Calls", ConstantFilter = "PBXID = 1", Filter = "Cost > 0" };
        view.Fields.Add(FilterViewField.Create("ID"));
        view.Fields.Add(FilterViewField.Create("Cost").SetFullName("Calls.Cost").SetDataType(SqlDbType.Money));
        view.Fields.Add(FilterViewField.Create("Note").Hide());
        return view;
    }

    [Fact]
    public void Select_TakesVisibleFieldsBothFiltersAndDefaultOrder()
    {
        var view = View();
        view.RowLimit = 100;

        // RowLimit adds TOP 100, and the hidden Note field is left out.
        Assert.Equal("SELECT  TOP 100 ID AS ID, Calls.Cost AS Cost FROM Calls WHERE (PBXID = 1) AND (Cost > 0)  ORDER BY ID", view.GetSql());
        // The count query reuses the same WHERE clause but has no ORDER BY.
        Assert.Equal("SELECT Count(ID) FROM Calls WHERE (PBXID = 1) AND (Cost > 0) ", view.GetRowsCount());
    }

    [Fact]
    public void Select_PagesWithOffsetAndSortsByChosenFields()
    {
        var view = View();
        view.Filter = "";
        view.SortedFieldNames.Add("Cost");
        view.Fields[1].SortDirection = SortDirection.Desc;

        // With Filter empty, the constant filter stands alone without parentheses; page 3 of 50
        // rows skips (3 - 1) × 50 = 100 rows.
        Assert.Equal("SELECT ID AS ID, Calls.Cost AS Cost FROM Calls WHERE PBXID = 1  ORDER BY Cost Desc OFFSET ((3 - 1) * 50) ROWS FETCH NEXT 50 ROWS ONLY", view.GetSql(3, 50));
    }

    [Fact]
    public void Select_GroupedAggregatesOtherFieldsByType()
    {
        var view = View();
        view.Fields[0].SetGroupFunction(GroupFunction.Grouped);

        // Grouping ID makes it the GROUP BY column, and Cost, a Money field, is aggregated with
        // AVG.
        Assert.Equal("SELECT  (ID) AS ID, AVG (Calls.Cost) AS Cost FROM Calls WHERE (PBXID = 1) AND (Cost > 0)  GROUP BY ID ORDER BY ID", view.GetSql());
    }

    [Fact]
    public void GroupFunction_AveragesBigIntColumns()
    {
        Assert.Equal(GroupFunction.Avg, FilterViewField.Create("Bytes").SetDataType(SqlDbType.BigInt).GetGroupFunction());
    }
}
