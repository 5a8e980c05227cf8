using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Text;

namespace QuataRo.Shared.Csv
{
  /// <summary>
  /// Writes a data reader as CSV to Stream: a header row with the column names, then one row per
  /// record. Values use the current culture; a value holding the delimiter, a quote or a line
  /// break is quoted, with quotes doubled. Null and DBNull give an empty field.
  /// </summary>
  public class CSVWriter
  {
    public class CsvWriterEventHandlerProgress : EventArgs
    {
      public CsvWriterEventHandlerProgress(long maxPosition)
      {
        MaxPosition = maxPosition;
      }

      /// <summary>Records written so far.</summary>
      public long MaxPosition { get; private set; }
    }

    /// <summary>Raised every 1000 records and once at the end.</summary>
    public event EventHandler<CsvWriterEventHandlerProgress> Progress;

    public TextWriter Stream { get; set; }

    private const char Delimiter = ',';

    public void Write(IDataReader reader)
    {
      string[] fields = new string[reader.FieldCount];
      for (int i = 0; i < fields.Length; i++)
        fields[i] = reader.GetName(i);
      WriteRow(fields);
      long records = 0;
      while (reader.Read())
      {
        for (int i = 0; i < fields.Length; i++)
          fields[i] = Convert.ToString(reader.IsDBNull(i) ? null : reader.GetValue(i), CultureInfo.CurrentCulture);
        WriteRow(fields);
        records++;
        if (records % 1000 == 0)
          Progress?.Invoke(this, new CsvWriterEventHandlerProgress(records));
      }
      Stream.Flush();
      Progress?.Invoke(this, new CsvWriterEventHandlerProgress(records));
    }

    private void WriteRow(string[] fields)
    {
      StringBuilder line = new StringBuilder();
      for (int i = 0; i < fields.Length; i++)
      {
        if (i > 0)
          line.Append(Delimiter);
        string value = fields[i] ?? string.Empty;
        if (value.IndexOf(Delimiter) >= 0 || value.IndexOf('"') >= 0 || value.IndexOf('\r') >= 0 || value.IndexOf('\n') >= 0)
          line.Append('"').Append(value.Replace("\"", "\"\"")).Append('"');
        else
          line.Append(value);
      }
      Stream.WriteLine(line.ToString());
    }
  }
}
