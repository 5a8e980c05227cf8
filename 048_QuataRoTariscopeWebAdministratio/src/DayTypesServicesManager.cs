/*
 * Reads and changes day-type records, dates tagged with a day type, description and every-year
 * flag, through DAL.DateServicesModifiers, and each call opens its own connection from
 * TariscopeSettings. Load builds FullDayTypeModel items for one year. Search and Sort then narrow
 * and order that list in memory, while Add, Edit, Get and Delete work on a single record by ID.
 * For export, ForExport must be assigned before RowsCount or GetCellText is used; each row is
 * written as five text cells.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	public class DayTypesServicesManager : CookieBase<FullDayTypeModel>, IExport, ITariscopeExportTable
	{
		public string[] ColumnHeaders = { "ID", "Day", "Description", "DayType", "EveryYear" };

		public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();



		public DayTypesServicesManager() : base("DayTypesServices") { }

		public override void InitColumns()
		{
			// The column dictionary is left empty, so no per-column visibility flags are kept for
			// this table.
			Columns = new Dictionary<string, bool>
			{

			};
		}

		public override List<FullDayTypeModel> Sort(List<FullDayTypeModel> list)
		{
			// SortColumnName and IsAsc come from the base class. A name with no case here, such as
			// "ID", returns the same list instance in its loaded order.
			switch (SortColumnName)
			{
				case "Day":
					if (IsAsc) return list.OrderBy(item => item.Day).ToList();
					else return list.OrderByDescending(item => item.Day).ToList();
				case "Description":
					if (IsAsc) return list.OrderBy(item => item.Description).ToList();
					else return list.OrderByDescending(item => item.Description).ToList();
				case "DayType":
					if (IsAsc) return list.OrderBy(item => item.DayType).ToList();
					else return list.OrderByDescending(item => item.DayType).ToList();
				case "EveryYear":
					if (IsAsc) return list.OrderBy(item => item.EveryYear).ToList();
					else return list.OrderByDescending(item => item.EveryYear).ToList();
				default:
					break;
			}
			return list;
		}

		/// <summary>
		/// Загрузка данных
		/// </summary>
		/// <param name="Year">Год, для которого будет загружаться информация</param>
		/// <returns>Возврашается список записей</returns>
		public List<FullDayTypeModel> Load(int Year)
		{
			var list = new List<FullDayTypeModel>();

			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				foreach (var dayModifer in new DAL.DateServicesModifiers(connection).Load(Year))
				{
					list.Add(new FullDayTypeModel
					{
						ID			= dayModifer.ID,
						Description	= dayModifer.Description,
						Day			= dayModifer.DayDate,
						DayType		= dayModifer.DayType,
						EveryYear	= dayModifer.EveryYear
					});
				}
			}

			return list;
		}

		/// <summary>
		/// Поиск
		/// </summary>
		/// <param name="list">Список, в котором будет вестись поиск</param>
		/// <param name="Search">Условие поиска</param>
		/// <returns></returns>
		public List<FullDayTypeModel> Search(List<FullDayTypeModel> list, string Search)
		{
			// A blank query returns the input list itself, not a copy.
			if (string.IsNullOrWhiteSpace(Search)) return list;

			var listToReturn = new List<FullDayTypeModel>();

			foreach (var item in list)
			{
				bool isDescription = false;
				bool isDate = false;

				if (string.IsNullOrWhiteSpace(Search)) isDescription = true;
				else
				{
					// Matching is a case-insensitive substring test on the description or on the
					// short date text, which follows the current culture. For example, "holiday"
					// matches the description "New Year Holiday".
					isDescription = item.Description.ToLower().Contains(Search.ToLower());
					isDate = item.Day.ToShortDateString().ToLower().Contains(Search.ToLower());
				}

				if (isDescription|isDate) listToReturn.Add(item);
			}

			return listToReturn;


		}

		/// <summary>
		/// Добавления элемента
		/// </summary>
		/// <param name="fdtm">Модель элемента</param>
		/// <returns></returns>
		public bool Add(FullDayTypeModel fdtm)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				// The DAL Add result counts as success only when it is greater than zero.
				return new DAL.DateServicesModifiers(connection).Add(fdtm.Day, fdtm.EveryYear, fdtm.DayType, fdtm.Description) > 0;
			}
		}

		/// <summary>
		/// Редактирование записи
		/// </summary>
		/// <param name="fdtm">Запись, котороую нужно переписать</param>
		/// <returns></returns>
		public bool Edit(FullDayTypeModel fdtm)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				DAL.DateServicesModifiers load = new DAL.DateServicesModifiers(connection);
				// Edit loads the stored record first and overwrites only these four fields before
				// saving, so the ID of the record is never changed.
				DAL.DateServiceModifier service = load.Details(fdtm.ID);
				service.Description = fdtm.Description;
				service.DayDate = fdtm.Day;
				service.DayType = fdtm.DayType;
				service.EveryYear = fdtm.EveryYear;
				return load.Save(service);
			}
		}

		/// <summary>
		/// Получение  записи
		/// </summary>
		/// <param name="id">Идентификатор записи</param>
		/// <returns>Запись</returns>
		public FullDayTypeModel Get(int id)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				var item = new DAL.DateServicesModifiers(connection).Details(id);
				return new FullDayTypeModel
				{
					ID			= item.ID,
					Description	= item.Description,
					Day			= item.DayDate,
					DayType		= item.DayType,
					EveryYear	= item.EveryYear
				};
			}
		}

		/// <summary>
		/// Удаление записи
		/// </summary>
		/// <param name="id">Идентификатор записи</param>
		/// <returns></returns>
		public bool Delete(int id)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				return new DAL.DateServicesModifiers(connection).Delete(id);
			}
		}


		#region Export
		public List<FullDayTypeModel> ForExport { get; set; }

		public ExportTo Format { get; set; }

		public int ColumnsCount { get => 5; }

		/// <summary>
		/// ForExport has to be set before export starts, because rows are counted from it.
		/// </summary>
		public int RowsCount { get => ForExport.Count; }

		/// <summary>
		/// A DayType value is used directly as an index here, so values 0 to 4 are valid. For
		/// example, 4 gives "Holiday" and 0 gives an empty cell.
		/// </summary>
		public static string[] DayTypeStr = { "", "Workday", "Saturday", "Sunday", "Holiday"};

		/// <summary>
		/// These declared types differ from the text GetCellText produces; for example, column 1 is
		/// declared DateTime but is written as day.month.
		/// </summary>
		public Type GetCellType(int row, int column)
		{
			switch (column)
			{
				case 0:
					return typeof(int);
				case 1:
					return typeof(DateTime);
				case 2:
					return typeof(string);
				case 3:
					return typeof(int);
				case 4:
					return typeof(bool);
				default:
					return typeof(string);
			}
		}

		public string GetColumnName(int column)
		{
			return ColumnHeaders[column];
		}

		public int GetColumnWidth(int column)
		{
			// With five columns, PDF output is 5 × 160 = 800 wide, while other formats use 200 per
			// column.
			if (Format != ExportTo.Pdf) return 200;

			return 160;
		}

		public int GetColumnHeadersHeight()
		{
			return 30;
		}

		public bool GetColumnVisible(int column)
		{
			return true;
		}

		public bool GetRowVisible(int row) => true;

		public int GetRowHeight(int row) => 20;

		public string GetCellText(int row, int column)
		{
			switch (column)
			{
				case 0:
					return ForExport[row].ID.ToString();
				case 1:
					// Only the day and month are written, without zero padding or year, so 5 March
					// becomes "5.3".
					return $"{ForExport[row].Day.Day}.{ForExport[row].Day.Month}";
				case 2:
					return ForExport[row].Description ?? "";
				case 3:
					return DayTypeStr[ForExport[row].DayType];
				case 4:
					return ForExport[row].EveryYear.ToString();
				default:
					return "";
			}
		}

		public ExportStyle GetTableStyle()
		{
			return Style.Value.GetRegularStyle();
		}

		public ExportStyle GetCellStyle(int row, int column)
		{
			// A row index of -1 marks the header row, which gets the head style; every other row
			// gets the regular style.
			if (row == -1)
			{
				return Style.Value.GetHeadStyle();
			}

			return Style.Value.GetRegularStyle();
		}

		#endregion
	}
}
