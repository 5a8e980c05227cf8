/*
 * Checks that a FilterGridView saved with XmlSerializer reads back with its name, source, owner,
 * filters, fields, sort order, colours and row coloring. It also checks that a field's default
 * group function follows its data type and content type until one is set explicitly. RoundTrip
 * serializes the view to a string and deserializes it again.
 */
using System.Data;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using Xunit;

public class FilterGridViewTests
{
    private static FilterGridView RoundTrip(FilterGridView view)
    {
        var serializer = new XmlSerializer(typeof(FilterGridView));
        using var writer = new StringWriter();
        serializer.Serialize(writer, view);
        using var reader = new StringReader(writer.ToString());
        return (FilterGridView)serializer.Deserialize(reader);
    }

    [Fact]
    public void SavedView_ReadsBackWithFieldsColorsAndColoring()
    {
        var view = new FilterGridView("Calls", "admin") { Name = "Long calls", ConstantFilter = "Duration > 60" };
        // Each Set call returns the field, so one chained expression builds a complete field.
        view.Fields.Add(FilterViewField.Create("Cost").SetFullName("Calls.Cost").SetDataType(SqlDbType.Money).SetGroupFunction(GroupFunction.Sum));
        view.Fields.Add(FilterViewField.Create("Number").Hide());
        view.SortedFieldNames.Add("Cost");
        view.ForeColor = Color.Red;
        view.ColoringRows.Add(new ColoringData { ColumnShortName = "Cost", Operator = Condition.MoreOrEqual, Value = "10", BackgroundColor = Color.Yellow });

        var read = RoundTrip(view);

        Assert.Equal(("Long calls", "Calls", "admin", "Duration > 60"), (read.Name, read.Source, read.Owner, read.ConstantFilter));
        // Colours are compared with ToArgb because Color equality also compares the name, and a
        // named Color can differ from one rebuilt from its value.
        Assert.Equal(Color.Red.ToArgb(), read.ForeColor.ToArgb());
        Assert.Equal(new[] { "Cost" }, read.SortedFieldNames);
        Assert.Equal(2, read.Fields.Count);
        Assert.Equal(("Calls.Cost", SqlDbType.Money, GroupFunction.Sum, true), (read.Fields[0].FullName, read.Fields[0].DataType, read.Fields[0].GroupFunction, read.Fields[0].Visible));
        Assert.False(read.Fields[1].Visible);
        Assert.Equal(Color.Yellow.ToArgb(), read.ColoringRows[0].BackgroundColor.ToArgb());
        // GetCondition turns the MoreOrEqual operator into its SQL symbol.
        Assert.Equal(">=", read.ColoringRows[0].Operator.GetCondition());
    }

    [Theory]
    [InlineData(SqlDbType.Int, "", GroupFunction.Avg)]
    [InlineData(SqlDbType.BigInt, "", GroupFunction.Avg)]
    [InlineData(SqlDbType.NVarChar, "", GroupFunction.Min)]
    [InlineData(SqlDbType.Int, "image/png", GroupFunction.Count)]
    public void GroupFunction_FollowsTheColumnTypeUnlessSet(SqlDbType type, string contentType, GroupFunction expected)
    {
        // From the cases: Int and BigInt default to Avg, NVarChar to Min, and a content type such
        // as image/png forces Count regardless of the data type.
        var field = FilterViewField.Create("X").SetDataType(type).SetContentType(contentType);

        Assert.Equal(expected, field.GetGroupFunction());
        // An explicitly set function overrides the default, and GetText renders Max as MAX.
        Assert.Equal(GroupFunction.Max, field.SetGroupFunction(GroupFunction.Max).GetGroupFunction());
        Assert.Equal("MAX", field.GetGroupFunction().GetText());
    }
}
