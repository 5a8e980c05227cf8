/*
 * Splits one delimited line into fields, using a single flag to track whether the scan is inside
 * quotes. Delimiters inside quotes stay in the field, and each field is trimmed when it ends.
 */
using System.Collections.Generic;
using System.Text;

public static class CsvHelper
{
    public static string[] SplitCSV(string strSource,
       char strDelimiter = ',',
       char strQuote = '"')
    {
        string statement = string.Empty;
        var tokens = new List<string>();
        bool quoted = false;
        var builder = new StringBuilder();
        statement = strSource;
        // A null source throws at Length, and an empty one yields no fields.
        for (int i = 0; i < statement.Length; i++)
        {
            // A quote at index 1 is handled as an opening quote only when outside quotes.
            if ((statement[i] == strQuote && !quoted)
                  || (statement[i] == strQuote && i == 1 && !quoted))
            {
                if ((i + 1) < statement.Length && statement[i + 1] == strQuote)
                {
                    if ((i + 2) < statement.Length && statement[i + 2] == strQuote) //""" case
                    {
                        i = i + 2;
                        builder.Append(statement[i]);
                        quoted = true;
                    }
                    else if ((i + 2) < statement.Length && statement[i + 2] == strDelimiter 
                        || statement.Length == i+2)  //from_string:  "", case
                    {
                        builder.Append("");
                        quoted = true;
                    }
                    else
                    {
                        // i is not advanced here, so the second quote then opens a quoted section
                        // on the next pass.
                        builder.Append(statement[i]); // adds the second char
                    }
                }
                else
                {
                    quoted = true;
                }
            }
            else if ((statement[i] == strQuote & quoted)
                   || (statement[i] == strQuote && i == 1))
            {
                // Inside quotes, a doubled quote keeps one quote and stays quoted, so "a""b" gives
                // a"b. A tripled quote keeps one quote and closes the quoted section.
                if ((i + 1) < statement.Length && statement[i + 1] == strQuote)
                {
                    if ((i + 2) < statement.Length && statement[i + 2] == strQuote) //""" case
                    {
                        i = i + 2;
                        builder.Append(statement[i]);
                        quoted = false;
                    }
                    else
                    {
                        i++;
                        builder.Append(statement[i]); // adds the second char
                    }
                }
                else
                {
                    quoted = false;
                }
            }
            else if ((statement[i] == strDelimiter)
                     & !quoted)
            {
            }
            else
            {
                builder.Append(statement[i]);
            }
            // A field ends at an unquoted delimiter or at the last character, and text still
            // inside quotes at the end is dropped. So a,,b gives three fields, but a, gives only
            // one.
            if (statement[i] == strDelimiter
                    || i == statement.Length - 1)
            {
                if (!quoted)
                {
                    // Spaces and delimiters are trimmed from the field's edges even when they were
                    // quoted.
                    tokens.Add(builder.ToString().Trim(' ', strDelimiter));
                    builder.Length = 0;
                }
           }
        }
        return tokens.ToArray();
    }
}
