using System.Collections.Generic;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;

namespace QuataRo.Shared.Csv
{
  /// <summary>
  /// CSV row splitting. Marked as a standard module so that Visual Basic callers may also call
  /// CsvSplit without the type name.
  /// </summary>
  [StandardModule]
  public static class MyExtensions
  {
    /// <summary>
    /// Splits one CSV row at delimiter. A field in double quotes may hold the delimiter; its
    /// enclosing quotes are removed and a doubled quote inside becomes one quote.
    /// </summary>
    public static string[] CsvSplit(this string row, char delimiter = ',')
    {
      List<string> fields = new List<string>();
      StringBuilder field = new StringBuilder();
      bool quoted = false;
      for (int i = 0; i < row.Length; i++)
      {
        char c = row[i];
        if (quoted)
        {
          if (c == '"')
          {
            if (i + 1 < row.Length && row[i + 1] == '"')
            {
              field.Append('"');
              i++;
            }
            else
              quoted = false;
          }
          else
            field.Append(c);
        }
        else if (c == '"')
          quoted = true;
        else if (c == delimiter)
        {
          fields.Add(field.ToString());
          field.Clear();
        }
        else
          field.Append(c);
      }
      fields.Add(field.ToString());
      return fields.ToArray();
    }
  }
}
