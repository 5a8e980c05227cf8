/*
 * Turns a DataTable into a CallsDetailsModel, builds a SQL condition for a text search, and
 * flattens the model into string rows for export; the Headers flags, all set true on conversion,
 * decide which columns ForExport keeps.
 */
using System.Data;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;

public static class TariscopeViewsCallsDetailsManagerExtensions
{
    public static CallsDetailsModel ToCallsDetailsModel(this DataTable data)
    {
        CallsDetailsModel model = new();

        foreach (DataColumn header in data.Columns)
            model.Headers.Add(header.ColumnName, true);

        foreach (DataRow row in data.Rows)
            model.Rows.Add(row.ItemArray);

        return model;
    }

    public static string ToSql(this SearchItem si, Dictionary<string, bool> heads)
    {
        // Full gives = '{0}', otherwise LIKE '%{0}%'; Reg adds a case-sensitive collation. For
        // column "Name", text "O'B" and both flags false the result is "[Name]  LIKE '%O''B%'",
        // with two spaces where reg is empty.
        string sql = string.Empty, pattern = string.Empty, filter = si.Full ? "=" : "LIKE",
            reg = si.Reg ? "COLLATE Latin1_General_CS_AS" : string.Empty;
        // Single quotes are doubled so the text stays inside the quoted literal; a null text
        // formats as empty, giving '%%' or ''.
        string searchText = si.SearchText?.Replace("'", "''");
        if (si.Full)
            pattern = "'{0}'";
        else
            pattern = "'%{0}%'";
        // With no column given, each key of heads gets its own bracketed test, joined by OR; an
        // empty heads yields an empty string.
        if (string.IsNullOrWhiteSpace(si.SearchColumn))
        {
            List<string> list = new();
            foreach (var item in heads)
                list.Add("(" + QuoteIdentifier(item.Key) + " " + reg + " " + filter + " " + string.Format(pattern, searchText) + ")");
            sql = string.Join(" OR ", list);
        }
        else
            sql += QuoteIdentifier(si.SearchColumn) + " " + reg + " " + filter + " " + string.Format(pattern, searchText);

        return sql;
    }

    /// <summary>
    /// Closing brackets inside the name are doubled, so "a]b" becomes "[a]]b]".
    /// </summary>
    private static string QuoteIdentifier(string name) =>
        "[" + name.Replace("]", "]]") + "]";

    public static List<List<string>> ForExport(this CallsDetailsModel cdm, bool IsTop)
    {
        var rows = new List<List<string>>();

        // Row-wise output: a first row of visible header names, then each data row keeping only
        // cells whose flag is set.
        if (IsTop)
        {
            var headers = new List<string>();
            foreach(var obj in cdm.Headers)
            {
                if (obj.Value)
                    headers.Add(obj.Key);
            }
            rows.Add(headers);
            foreach(var row in cdm.Rows)
            {
                var newrow = new List<string>();
                var i = 0;
                foreach (var obj in row)
                {
                    if (cdm[i].Value)
                        newrow.Add(obj.ToString());
                    i++;
                }
                rows.Add(newrow);
            }
            return rows;
        }

        // Transposed output: each visible column becomes one row of its header followed by its
        // value from every data row; columns also counts hidden headers, so it stays the cell
        // index.
        var columns = 0;
        foreach (var obj in cdm.Headers)
        {
            if (obj.Value)
            {
                var newrow = new List<string> { obj.Key };
                foreach (var row in cdm.Rows)
                    newrow.Add(row[columns].ToString());
                rows.Add(newrow);
            }
            columns++;
        }
        return rows;
    }
}
