using System.Collections.Generic;
using System.Text;

/// <summary>
/// Splits one CSV row. A field that starts with the quote character runs to its closing quote and
/// may hold delimiters; a doubled quote inside it stands for one quote. The quotes are removed.
/// </summary>
public static class CsvSplitter
{
    public static string[] SplitCsv(string row, char delimiter, char quote)
    {
        var fields = new List<string>();
        var field = new StringBuilder();
        bool inQuotes = false;
        for (int i = 0; i < row.Length; i++)
        {
            char c = row[i];
            if (inQuotes)
            {
                if (c == quote && i + 1 < row.Length && row[i + 1] == quote) { field.Append(quote); i++; }
                else if (c == quote) inQuotes = false;
                else field.Append(c);
            }
            else if (c == quote && field.Length == 0) inQuotes = true;
            else if (c == delimiter) { fields.Add(field.ToString()); field.Clear(); }
            else field.Append(c);
        }
        fields.Add(field.ToString());
        return fields.ToArray();
    }
}
