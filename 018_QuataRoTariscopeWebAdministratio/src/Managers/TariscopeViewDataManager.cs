/*
 * Runs call-row actions on a comma-separated list of call IDs: each call is retariffed on its own,
 * or the whole list is deleted in one call. It also saves combined filters and exposes a loaded
 * DisplayViewModel to the export code through the table interface. All of the export members read
 * DataFroExport, so it has to be assigned before any of them is used.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.Linq;


namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers
{
	public class TariscopeViewDataManager : IExport, ITariscopeExportTable
	{
		/// <summary>
		/// Every export member dereferences this field, so it must be assigned before export
		/// starts.
		/// </summary>
		public DisplayViewModel DataFroExport;
		public void RechargeRows(string ids)
		{
			var idList = StringToList(ids);
			using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
			{
				var daCalls = new CallItems(cn);

				foreach (var id in idList)
				{
					// Each ID is retariffed with its own call, while DeleteRows passes the whole
					// list at once.
					daCalls.TariffByID(id);
				}
			}
		}

		public void DeleteRows(string ids)
		{
			var idList = StringToList(ids);

			using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
			{
				var daCalls = new CallItems(cn);

				daCalls.DeleteCalls(idList);
			}
		}

		public void SaveFilter(string Name, string BaseFilter, string Filter, string OwnerName, string ViewType)
		{
			var filterStr = "";

			// When both parts are present they are joined with AND; otherwise whichever part is
			// non-blank is used. When both are blank, the blank BaseFilter is stored.
			if (!string.IsNullOrWhiteSpace(BaseFilter) && !string.IsNullOrWhiteSpace(Filter))
			{
				filterStr = BaseFilter + " AND " + Filter;
			}
			else if (string.IsNullOrWhiteSpace(BaseFilter) && !string.IsNullOrWhiteSpace(Filter))
			{
				filterStr = Filter;
			}
			else
			{
				filterStr = BaseFilter;
			}

			// The filter is stored through the manager for this view type, with a blank Path and
			// the local time as ChangeDate.
			var mngr = TariscopeFilters.Instance(ViewType);

			var obj = new FilterInfo
			{
				Name = Name,
				Path = "",
				Filter = new ViewFilter(Name, filterStr, ViewType, OwnerName)
				{
					ChangeDate = DateTime.Now
				}
			};

			mngr.Save(obj);
		}

		/// <summary>
		/// Fixed Excel widths keyed by column ID; columns not listed here share 800 evenly.
		/// </summary>
		private static readonly Dictionary<string, int> columnWidths = new Dictionary<string, int>
		{
			{ "CallDateTime", 100 },
			{ "RecType", 110 },
			{ "CallType", 100 },
			{ "CallDirection", 85 },
			{ "NumberA", 80 },
			{ "NumberB", 80 },
			{ "CallSeconds", 90 },
			{ "Cost", 70 },
			{ "ID", 60 },
			{ "ParentCallID", 110 },

		};

		/// <summary>
		/// Blank input gives an empty list. Entries that fail to parse become 0 and are dropped
		/// along with negatives, so "12,abc,-3,0, 7" yields 12 and 7.
		/// </summary>
		private List<long> StringToList(string str)
		{
			var res = new List<long>();

			if (string.IsNullOrWhiteSpace(str))
			{
				return res;
			}

			var list = str.Split(',').ToList();
			foreach (var id in list)
			{
				long.TryParse(id, out var parsed);
				if (parsed > 0)
				{
					res.Add(parsed);
				}
			}

			return res;
		}

		public ExportTo Format { get; set; }
		public int ColumnsCount => DataFroExport.Columns.Count;
		public int RowsCount => DataFroExport.Rows.Count;
		public Type GetCellType(int row, int column)
		{
			// The row is ignored, so all cells in a column share one type, taken from its
			// type-name string.
			return Type.GetType(DataFroExport.RowsType[column]);
		}

		public string GetColumnName(int column)
		{
			return DataFroExport.Columns[column];
		}

		public int GetColumnWidth(int column)
		{
			if (Format == ExportTo.Excel)
			{
				// The lookup uses RowsID, not the display name. With 5 unlisted columns, each gets
				// 800 / 5 = 160.
				if (columnWidths.Keys.Contains(DataFroExport.RowsID[column]))
				{
					return columnWidths[DataFroExport.RowsID[column]];
				}

				return 800 / DataFroExport.Columns.Count;
			}

			return 200;
		}
		public int GetColumnHeadersHeight()
		{
			return 30;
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
			// A null cell exports as an empty string.
			return DataFroExport.Rows[row][column]?.ToString() ?? "";
		}

		public ExportStyle GetTableStyle()
		{
			return Style.Value.GetRegularStyle();
		}
		public ExportStyle GetCellStyle(int row, int column)
		{
			// Row -1 denotes the header row.
			if (row == -1)
			{
				return Style.Value.GetHeadStyle();
			}

			return Style.Value.GetRegularStyle();

		}
		public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
	}
}
