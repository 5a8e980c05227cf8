/*
 * Reads PBX-specific call detail rows for the selected calls. It finds a call's PbxId, and the
 * parser for that PBX supplies the name of its details table. Rows from that table are read one
 * page at a time, narrowed by an optional filter or by a filter plus search, then stripped of
 * empty columns on request and turned into a CallsDetailsModel. A separate part exposes a
 * list-of-lists grid for export, with the first row or the first column styled as headers.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using QuataRo.Tariscope.Parser;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers
{
	public class TariscopeViewsCallsDetailsManager : IExport, ITariscopeExportTable
	{
		/// <summary>
		/// Any failure, such as no matching call or a parser error, is swallowed and yields an
		/// empty string, which IsSupportPbx reads as unsupported.
		/// </summary>
		public async Task<string> GetTableName(long CallID)
		{
			var tableName = string.Empty;

			try
			{
				using (var cn = TariscopeSettings.Connection.GetConnection())
				{
					// When no call is found, GetPbxID returns 0, and that value is passed to the
					// factory unchanged.
					var pbx = ParsersFactory.GetParser(await GetPbxID(CallID, cn), TariscopeSettings.Connection.ConnectionString);

					tableName = pbx.CustomCommand(new[] { "GETDETAILSTABLENAME" }).ToString();
				}
			}
			catch { }

			return tableName;
		}

		public async Task<bool> IsSupportPbx(long CallID)
		{
			return !string.IsNullOrWhiteSpace(await GetTableName(CallID));
		}

		public async Task<int> GetPbxID(long firstId, SqlConnection sqlConnection, CancellationToken ct = default)
		{
			var daCalls = new CallItems(sqlConnection);
			// Returns the first column of the first row, or 0 when the call ID matches no row.
			using (SqlDataReader rs = await daCalls.GetCommand($"SELECT PbxId FROM viCalls WHERE ID={firstId}").ExecuteReaderAsync(ct))
			{
				if (await rs.ReadAsync(ct))
				{
					return rs.GetInt32(0);
				}
			}

			return 0;
		}

		public CallsDetailsModel OpenDetails(string TableName, long[] Ids, string Filter, int Start, int Count, bool HideEmpty)
		{
			var qr = BuildQuery(TableName, Ids, Filter, Start, Count);

			var dt = GetData(qr, HideEmpty);

			return dt.ToCallsDetailsModel();
		}

		public CallsDetailsModel OpenDetailsPlusSearch(string TableName, long[] Ids, DetailsFilterStack fs, int Start, int Count, bool HideEmpty)
		{
			var qr = BuildQueryPlusSearch(TableName, Ids, fs, Start, Count);

			var dt = GetData(qr, HideEmpty);

			return dt.ToCallsDetailsModel();
		}

		private DataTable GetData(string query, bool hide)
		{
			using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
			{
				var cmd = cn.CreateCommand();

				cmd.CommandText = query;
				// A timeout of 0 lets the query run without a time limit.
				cmd.CommandTimeout = 0;

				using (SqlDataReader rs = cmd.ExecuteReader())
				{
					var dt = new DataTable();
					dt.Load(rs);

					if(hide)
					{
						// Columns are removed only after the whole page has loaded, so emptiness
						// is judged on the current page alone.
						return RemoveEmpty(dt);
					}

					return dt;
				}
			}
		}

		private string BuildQuery(string TableName, long[] Ids, string Filter, int Start, int Count)
		{
			// The details rows are matched to the selected calls through their CallID column.
			var result = @"select * from " + TableName + @" where CallID in (" + string.Join(",", Ids) + ")";

			if (!string.IsNullOrWhiteSpace(Filter))
			{
				result += @" and (" + Filter + ")";
			}

			// OFFSET/FETCH needs an ORDER BY; with Start 40 and Count 20, rows 41 to 60 by ID are
			// returned.
			result += @" order by ID";
			result += $@" offset {Start} rows";
			result += $@" fetch next {Count} rows only";

			return result;
		}

		private string BuildQueryPlusSearch(string TableName, long[] Ids, DetailsFilterStack fs, int Start, int Count)
		{
			var result = @"select * from " + TableName + @" where CallID in (" + string.Join(",", Ids) + ")";

			if (!string.IsNullOrWhiteSpace(fs.CurrentFilter))
			{
				result += @" and (" + fs.CurrentFilter + ")";
			}

			// Unlike CurrentFilter, the search clause is always appended.
			result += @" and (" + fs.Search.ToSql(fs.Fields) + ")";

			result += @" order by ID";
			result += $@" offset {Start} rows";
			result += $@" fetch next {Count} rows only";

			return result;
		}

		/// <summary>
		/// A column is removed when every row holds null, an empty string or the text "0"; "0.00"
		/// counts as a value. A table with no rows loses all of its columns. The input table is
		/// left unchanged.
		/// </summary>
		private DataTable RemoveEmpty(DataTable dt)
		{
			var copyDt = dt.Copy();

			var toDel = new List<DataColumn>();

			foreach (DataColumn col in copyDt.Columns)
			{
				var added = true;

				foreach (DataRow row in copyDt.Rows)
				{
					// Database nulls arrive as DBNull, whose ToString() is empty, so they count as
					// empty.
					if (row[col] is not null
						&& row[col].ToString() != string.Empty
						&& row[col].ToString() != "0"
						)
					{
						added = false;
					}
				}

				if (added)
				{
					toDel.Add(col);
				}
			}

			foreach (var col in toDel)
			{
				copyDt.Columns.Remove(col);
			}

			return copyDt;
		}





		public ExportTo Format { get; set; }
		/// <summary>
		/// Each inner list is one row of cell texts; the first row's length sets the column count.
		/// </summary>
		public List<List<string>> ForExport { get; set; }
		public bool IsTop { get; set; } = false;
		public int ColumnsCount
		{
			get
			{
				if (ForExport.Count > 0)
				{
					return ForExport[0].Count;
				}

				return 0;
			}
		}
		public int RowsCount => ForExport.Count;
		public Type GetCellType(int row, int column)
		{
			return typeof(string);
		}

		public string GetColumnName(int column)
		{
			// No column names are given; headers come from the data and are marked by
			// GetCellStyle.
			return "";
		}

		public int GetColumnWidth(int column)
		{
			return 200;
		}
		public int GetColumnHeadersHeight()
		{
			return 0;
		}
		public bool GetColumnVisible(int column)
		{
			return true;
		}
		public bool GetRowVisible(int row)
		{
			return true;
		}
		public int GetRowHeight(int row)
		{
			return 20;
		}
		public string GetCellText(int row, int column)
		{
			return ForExport[row][column];
		}

		public ExportStyle GetTableStyle()
		{
			return Style.Value.GetRegularStyle();
		}
		public ExportStyle GetCellStyle(int row, int column)
		{
			// With IsTop set, the first row is styled as the header; otherwise the first column
			// is, as row labels.
			if (IsTop)
			{
				if (row == 0)
				{
					return Style.Value.GetHeadStyle();
				}
			}
			else
			{
				if (column == 0)
				{
					return Style.Value.GetHeadStyle();
				}
			}
			

			return Style.Value.GetRegularStyle();

		}
		public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
	}
}
