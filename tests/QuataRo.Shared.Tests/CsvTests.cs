/*
 * Checks that text written by CSVWriter from a DataTable reader splits back into the original
 * fields with CsvSplit, including a value holding a comma and quotes and a null value. It also
 * checks that CsvSplit keeps delimiters inside quotes and keeps empty fields.
 */
using System.Collections.Generic;
using System.Data;
using System.IO;
using QuataRo.Shared.Csv;
using Xunit;

namespace SharedLibraryTests
{
  public class CsvTests
  {
    [Fact]
    public void WriterOutputSplitsBackIntoTheSameFields()
    {
      var table = new DataTable();
      table.Columns.Add("ID", typeof(int));
      table.Columns.Add("Name", typeof(string));
      table.Rows.Add(1, "Smith, \"J\"");
      table.Rows.Add(2, null);
      var writer = new CSVWriter();
      var progress = new List<long>();
      writer.Progress += (s, e) => progress.Add(e.MaxPosition);
      var text = new StringWriter();
      writer.Stream = text;

      writer.Write(table.CreateDataReader());

      // Splitting on the writer's own NewLine and dropping empty entries leaves the header line
      // plus one line per row.
      string[] lines = text.ToString().Split(new[] { text.NewLine }, System.StringSplitOptions.RemoveEmptyEntries);
      Assert.Equal(3, lines.Length);
      Assert.Equal(new[] { "ID", "Name" }, lines[0].CsvSplit());
      Assert.Equal(new[] { "1", "Smith, \"J\"" }, lines[1].CsvSplit());
      // The null Name comes back as an empty field.
      Assert.Equal(new[] { "2", "" }, lines[2].CsvSplit(','));
      // Exactly one Progress event was raised, and its MaxPosition of 2 equals the two rows
      // written.
      Assert.Equal(new long[] { 2 }, progress);
    }

    [Fact]
    public void CsvSplitKeepsQuotedDelimitersAndEmptyFields()
    {
      Assert.Equal(new[] { "cdrRecordType", "a;b", "", "x" }, "\"cdrRecordType\";\"a;b\";;x".CsvSplit(';'));
    }
  }
}
