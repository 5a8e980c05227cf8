/*
 * Parses one comma-separated call record row into 32 string properties, assigned by column
 * position. The row constructor checks the row with IsRowValid, removes an outer
 * quote-and-semicolon wrapping with GetNormalizedStr, and rewrites doubled quotes in one of two
 * ways. Which way depends on whether the raw row ends with ';'. It then splits the row with
 * CsvSplitter.
 */
using System;

internal class CallDirectionGrandstream
{
    public const string Inbound = "Inbound";
    public const string Outbound = "Outbound";
    public const string Internal = "Internal";
    public const string External = "External";
}

internal class CallGrandstream
{
    public string AcctId { get; set; }
    public string Accountcode { get; set; }
    public string Src { get; set; }
    public string Dst { get; set; }
    public string Dcontext { get; set; }
    public string Clid { get; set; }
    public string Channel { get; set; }
    public string Dstchannel { get; set; }
    public string Lastapp { get; set; }
    public string Lastdata { get; set; }
    public string Start { get; set; }
    public string Answer { get; set; }
    public string End { get; set; }
    public string Duration { get; set; }
    public string Billsec { get; set; }
    public string Disposition { get; set; }
    public string Amaflags { get; set; }
    public string Uniqueid { get; set; }
    public string Userfield { get; set; }
    public string Channel_ext { get; set; }
    public string Dstchannel_ext { get; set; }
    public string Service { get; set; }
    public string Caller_name { get; set; }
    public string Recordfiles { get; set; }
    public string Dstanswer { get; set; }
    public string Chanext { get; set; }
    public string Dstchanext { get; set; }
    public string Session { get; set; }
    public string Action_owner { get; set; }
    public string Action_type { get; set; }
    public string Src_trunk_name { get; set; }
    public string Dst_trunk_name { get; set; }

    public CallGrandstream()
    { }

    public CallGrandstream(string row)
    {
        string normalizedRow;
        // A row that fails IsRowValid leaves every property null instead of throwing.
        if (!IsRowValid(row)) return;
        // This tests the raw row, not the normalized one. In a wrapped row, the first Replace
        // collapses doubled quotes, and the second turns any pair still left into
        // quote-space-quote.
        if (row[row.Length - 1] == ';')
        {
            normalizedRow = GetNormalizedStr(row).Replace("\"\"", "\"").Replace("\"\"", "\" \"") + " ";
        }
        else
        {
            // Unwrapped rows turn `,"" ` into `,` and `,""` into `,"`. They also drop a quote
            // after '>', then collapse the remaining doubled quotes.
            normalizedRow = GetNormalizedStr(row).Replace(",\"\" ", ",").Replace(",\"\"", ",\"").Replace(">\"", ">").Replace("\"\"", "\"") + " ";
        }
        // Fields are read at indexes 0 to 31, so the split must yield at least 32 entries.
        var array = CsvSplitter.SplitCsv(normalizedRow, ',', '\"');
        AcctId = array[0];
        Accountcode = array[1];
        // Src and Dst drop every '#', the same removal IsRowValid applies before parsing them as
        // numbers.
        Src = array[2].Replace("#", "");
        Dst = array[3].Replace("#", "");
        Dcontext = array[4];
        Clid = array[5];
        Channel = array[6];
        Dstchannel = array[7];
        Lastapp = array[8];
        Lastdata = array[9];
        Start = array[10];
        Answer = array[11];
        End = array[12];
        Duration = array[13];
        Billsec = array[14];
        Disposition = array[15];
        Amaflags = array[16];
        Uniqueid = array[17];
        Userfield = array[18];
        Channel_ext = array[19];
        Dstchannel_ext = array[20];
        Service = array[21];
        Caller_name = array[22];
        Recordfiles = array[23];
        Dstanswer = array[24];
        Chanext = array[25];
        Dstchanext = array[26];
        Session = array[27];
        Action_owner = array[28];
        Action_type = array[29];
        Src_trunk_name = array[30];
        Dst_trunk_name = array[31];
    }

    public void FillFields(string row)
    { }

    /// <summary>
    /// The row is normalized, then split on double quotes, single quotes and commas. Piece 0 must
    /// parse as int, and pieces 2 and 3 as long once '#' is removed, with '*' also trimmed from
    /// piece 3. For example, 5,,#100,*200 passes as 5, empty, 100 and 200.
    /// </summary>
    public static bool IsRowValid(string row)
    {
        if (string.IsNullOrEmpty(row)) return false;
        row = GetNormalizedStr(row);
        string[] array = row.Split('\"', '\'', ',');
        if (!int.TryParse(array[0], out int n))
            return false;
        
        if (!long.TryParse(array[2].Replace("#", ""), out long number))
            return false;
        
        if (!long.TryParse(array[3].Replace("#", "").Trim('*'), out number))
            return false;
        return true;
    }

    /// <summary>
    /// Only a row that starts with a double quote and ends with ';' changes: its first character
    /// and last two are dropped, so "1,2"; becomes 1,2.
    /// </summary>
    private static string GetNormalizedStr(string row)
    {
        if (row[0] == '\"' && row[row.Length - 1] == ';')
        {
            return row.Substring(1, row.Length - 3);
        }
        return row;
    }
}
