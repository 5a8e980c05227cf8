#region NameSpaces

using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Database.Management;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;

#endregion

namespace QuataRo.Tariscope.WebAdministration.Managers
{
	/// <summary>
	/// Back end for the database admin page: database details, active connections, backup history
	/// and the backup folder path. It also serves as an export table in two modes (see Mode).
	/// </summary>
	public class DatabaseManager : CookieBase<object>, IExport, ITariscopeExportTable
	{
		#region Privates

		/// <summary>
		/// Ключ для запись пути бэкапов в словарь
		/// </summary>
		private const string PATH_DIC_NAME = "WebAdminBackpPath";

		/// <summary>
		/// Запрос для смепы пароля
		/// </summary>
		public const string CHANGE_SA_QUERY = "ALTER LOGIN [sa] WITH DEFAULT_DATABASE=[master] GO USE [master] GO ALTER LOGIN [sa] WITH PASSWORD=N'{0}' GO";

		#endregion

		#region Properties

		/// <summary>
		/// Контроллер бэкапов
		/// </summary>
		public static Backup BackupManager;

		#endregion

		#region Constructors

		/// <summary>
		/// Конструктор
		/// </summary>
		public DatabaseManager() : base("Database") { }

		#endregion

		#region Overridden Methods 

		/// <summary>
		/// Инициализация словаря колонок
		/// </summary>
		public override void InitColumns()
		{
			// Keys are the sixteen connection columns, in the same order as the cases in
			// GetCellText; true marks a column shown by default. Reordering entries changes which
			// column a visibility flag applies to.
			Columns = new Dictionary<string, bool>
			{
				{ "pid", true },
				{ "uid", true },
				{ "db", true },
				{ "stat", true },
				{ "trans", false },
				{ "cmd", false },
				{ "app", true },
				{ "wait", false },
				{ "cpu", true },
				{ "io", true },
				{ "muse", false },
				{ "login", false },
				{ "lastb", false },
				{ "host", true },
				{ "lib", false },
				{ "addr", false }
			};
		}

		/// <summary>
		/// Сортировка списка
		/// </summary>
		/// <param name="list"></param>
		/// <returns></returns>
		public override List<object> Sort(List<object> list)
		{
			// Connections are returned in the order they were read; no sort column is applied.
			return list;
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Получение описания бэкапа
		/// </summary>
		/// <param name="id">Идентификатор бэкапа</param>
		/// <returns></returns>
		public string GetDescription(int id)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				// All backups are loaded and filtered in memory; an unknown id gives an empty
				// description.
				var backup = DAL.Backups.Load(connection).FirstOrDefault( x => x.ID == id );
				if (backup == null)
				{
					return string.Empty;
				}

				return backup.Description;
			}
		}

		/// <summary>
		/// Сохранение описания бэкапа
		/// </summary>
		/// <param name="id">Идентификатор бэкапа</param>
		/// <param name="newDesc">Новое описание</param>
		/// <returns></returns>
		public bool SaveDescription(int id, string newDesc)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				DAL.Backup backup = DAL.Backups.Load(connection).FirstOrDefault(x => x.ID == id);
				backup.Description = newDesc;

				return new DAL.Backups(connection).Save(id, newDesc);
			}
		}

		/// <summary>
		/// Очиствка истории. Оствление только clenTitle.
		/// </summary>
		/// <param name="cleanedTitle">Запись, которая получит время последней очистки</param>
		/// <returns></returns>
		public bool ClearHistory(string cleanedTitle)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				DAL.Backups backups = new DAL.Backups(connection);
				backups.ClearBackupsHistory();
				// After the history is cleared, a single record stamped with the current local
				// time is added, so the history is not left empty by this call.
				return backups.Add(DateTime.Now, 3, cleanedTitle, "-", 0);
			}
		}

		/// <summary>
		/// Получение информации о базе 
		/// </summary>
		/// <param name="listWithLocalString">Список локализированных строк</param>
		/// <returns></returns>
		public Dictionary<string, string> GetDatabaseInfo(List<string> listWithLocalString)
		{
			var returnedDict = new Dictionary<string, string>();

			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				SqlCommand command = new SqlCommand(string.Empty, connection);
				// The database name comes from the Initial Catalog of the configured connection
				// string and is passed to sp_helpdb as a parameter.
				DbConnectionStringBuilder connectionDetails = new SqlConnectionStringBuilder(TariscopeSettings.Connection.ConnectionString);
				string dbName = (connectionDetails as SqlConnectionStringBuilder).InitialCatalog;
				command.CommandText = "EXEC sp_helpdb @dbName";
				command.Parameters.AddWithValue("@dbName", dbName);

				using (SqlDataReader reader = command.ExecuteReader())
				{
					// The server entry is added before the first row is read, so it is present
					// even when sp_helpdb returns no row. listWithLocalString needs at least nine
					// entries (indices 0 to 8) with distinct labels, because Dictionary.Add throws
					// on a duplicate key.
					returnedDict.Add(listWithLocalString[0], (connectionDetails as SqlConnectionStringBuilder).DataSource);

					if (reader.Read())
					{
						returnedDict.Add(listWithLocalString[1], reader["name"].ToString().Trim());
						returnedDict.Add(listWithLocalString[2], reader["db_size"].ToString().Trim());
						returnedDict.Add(listWithLocalString[3], reader["owner"].ToString().Trim());
						returnedDict.Add(listWithLocalString[4], reader["dbid"].ToString().Trim());
						returnedDict.Add(listWithLocalString[5], reader["created"].ToString().Trim());
						returnedDict.Add(listWithLocalString[6], reader["status"].ToString().Trim());
						returnedDict.Add(listWithLocalString[7], reader["compatibility_level"].ToString().Trim());

					}

					// The second result set of sp_helpdb lists the database files, one row each.
					reader.NextResult();

					// File keys get a counter starting at 1, for example "Name 1", "Size 1", "Name
					// 2", so they do not clash with the database-level keys that use the same
					// labels.
					int i = 0;
					while (reader.Read())
					{
						i++;
						returnedDict.Add(string.Format("{0} {1}", listWithLocalString[1], i), reader["name"].ToString().Trim());
						returnedDict.Add(string.Format("{0} {1}", listWithLocalString[8], i), reader["filename"].ToString().Trim());
						returnedDict.Add(string.Format("{0} {1}", listWithLocalString[2], i), reader["size"].ToString().Trim());


					}
				}
			}

			return returnedDict;
		}

		/// <summary>
		/// Получение списка соединений с текущей базой
		/// </summary>
		/// <returns>Список соединений</returns>
		public List<DatabaseConnectionsModel> GetConnections()
		{
			var list = new List<DatabaseConnectionsModel>();

			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				SqlCommand command = new SqlCommand(string.Empty, connection);
				string dbName = new SqlConnectionStringBuilder(TariscopeSettings.Connection.ConnectionString).InitialCatalog;
				// Only non-system processes connected to the current database are listed.
				command.CommandText = "SELECT * FROM ab_getconnections WHERE [IsSystemProcess]=0 AND [Database]=@database";
				command.Parameters.AddWithValue("@database", dbName);

				using (SqlDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						// Column names must match the view exactly, or the reader throws. Values
						// are kept as strings, and DBNull becomes an empty string.
						list.Add(new DatabaseConnectionsModel
						{
							ProcessID = reader["Process ID"].ToString(),
							User = reader["User"].ToString(),
							Database = reader["Database"].ToString(),
							Status = reader["Status"].ToString(),
							Transactions = reader["Open transactions"].ToString(),
							Command = reader["Command"].ToString(),
							Application = reader["Application"].ToString(),
							WaitTime = reader["Wait Time"].ToString(),
							CPU = reader["CPU"].ToString(),
							IO = reader["Physical IO"].ToString(),
							MemoryUsage = reader["Memory Usage"].ToString(),
							LoginTime = reader["Login Time"].ToString(),
							LastBatch = reader["Last Batch"].ToString(),
							Host = reader["Host"].ToString(),
							NetLib = reader["Net Library"].ToString(),
							NetAddress = reader["Net Address"].ToString(),
						});
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Получение последнего бэкапа
		/// </summary>
		/// <returns></returns>
		public string GetLastDatabaseBackupTime()
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				// The stored property value is returned as text, without parsing.
				return DAL.Properties.GetProperty(connection, "LASTBACKUP");
			}
		}

		/// <summary>
		/// Получение информации о бэкапах
		/// </summary>
		/// <returns></returns>
		public List<BackupModel> GetBackupHistory()
		{
			var list = new List<BackupModel>();

			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				foreach (var backup in DAL.Backups.Load(connection))
				{
					list.Add(new BackupModel
					{
						ID			= backup.ID,
						Description = backup.Description,
						FileName	= backup.Filename,
						RecDate		= backup.RecDate,
						Result		= backup.Result,
						Type		= backup.Type
					});
				}
			}

			return list;
		}

		/// <summary>
		/// Загрузка пути последнего бэкапа
		/// </summary>
		/// <returns></returns>
		public string  LoadPath()
		{ 
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				try
				{
					DAL.Dictionary dictionary = new DAL.Dictionary(connection);
					// The first stored entry is used. Any failure, including no entry at all,
					// falls back to the default folder.
					return dictionary.Details(-1, PATH_DIC_NAME)[0].Value;
				}
				catch (Exception)
				{
					return "C:\\";
				}
			}
		}

		/// <summary>
		/// Сохранение пути для папки, в которой будет хранится бэкап
		/// </summary>
		/// <param name="path">Путь</param>
		/// <returns></returns>
		public bool SavePath(string path)
		{
			using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
			{
				DAL.Dictionary dictionary = new DAL.Dictionary(connection);
				// Every existing entry under the key is deleted before saving, so at most one
				// remains; LoadPath reads only the first. If Save fails after the deletes,
				// LoadPath returns the default folder.
				var detailsInfo = dictionary.Details(-1, PATH_DIC_NAME);

				foreach (var dictionaryItem in detailsInfo)
				{
					dictionary.Delete(dictionaryItem.ID);
				}

				return dictionary.Save(PATH_DIC_NAME, path);
			}
		}

		#endregion

		#region Export

		/// <summary>
		/// Флаг для определения, что мы используем, таблицу исходящих или входящих номеров
		/// </summary>
		public bool Mode { get; set; } = false;

		/// <summary>
		/// Формат, в котором будет производиться экспорт
		/// </summary>
		public ExportTo Format { get; set; }

		/// <summary>
		/// Количество колонок
		/// </summary>
		public int ColumnsCount { get => Mode ? 2 : 16; }

		/// <summary>
		/// Количество строк
		/// </summary>
		public int RowsCount {
			// Mode true exports the info dictionary (key and value, two columns); false exports
			// the connections (sixteen columns).
			get {
				if (Mode) return StaticCollectionForInfo.Count;
				return StaticCollectionForConnections.Count;
			}
		}

		/// <summary>
		/// Лист, который содержит информации для экспорта в случае, когда выбрана вторая вкладка
		/// </summary>
		public List<DatabaseConnectionsModel> StaticCollectionForConnections;
		/// <summary>
		/// Словарь, который содержит информации для экспорта в случае, когда выбрана первая вкладка
		/// </summary>
		public Dictionary<string, string> StaticCollectionForInfo;

		/// <summary>
		/// Заголовки колонок
		/// </summary>
		public string[] ColumnHeaders;

		/// <summary>
		/// Стиль
		/// </summary>
		public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

		/// <summary>
		/// Получение информации о колонке
		/// </summary>
		/// <param name="row">Номер строки</param>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public Type GetCellType(int row, int column)
		{
			return typeof(string);
		}

		/// <summary>
		/// Получение имени колонки
		/// </summary>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public string GetColumnName(int column)
		{
			// For example, in connection mode column 0 reads ColumnHeaders[2]. The array must
			// therefore hold the two info headers followed by the sixteen connection headers,
			// eighteen in all.
			var arrayNum = Mode ? column : column + 2; 
			// Чтобы не добавлять несколько раз, заголовки колонок, 
			// я добавлял 2 последние в 1-ый индекс и решил использовать +2 для 
			// получения корректного значения
			return ColumnHeaders[arrayNum];
		}

		/// <summary>
		/// Получение ширины колонки
		/// </summary>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public int GetColumnWidth(int column)
		{
			if (Format == ExportTo.Pdf && !Mode)
			{
				// In a PDF of connections, 800 units are shared among the visible columns, for
				// example 8 visible columns give 100 each.
				return 800 / GetTableColumns().Count(x => x == true);
			}
			return 250;
		}

		/// <summary>
		/// Получение высоты заголовка
		/// </summary>
		/// <returns></returns>
		public int GetColumnHeadersHeight()
		{
			return 30;
		}

		/// <summary>
		/// Проверка колонки на вмдиомсть
		/// </summary>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public bool GetColumnVisible(int column)
		{
			if (Mode) return true; // Если Info, то НЕ ИМЕЕТ ЗНАЧЕНИЯ!!!

			return GetTableColumns()[column];
		}

		/// <summary>
		/// Получение вудимости строки
		/// </summary>
		/// <param name="row">Номер строки</param>
		/// <returns></returns>
		public bool GetRowVisible(int row) => true;

		/// <summary>
		/// Получение высоты строки
		/// </summary>
		/// <param name="row">Номер строки</param>
		/// <returns></returns>
		public int GetRowHeight(int row) => 20;

		/// <summary>
		/// Получение содержимого ячейки
		/// </summary>
		/// <param name="row">Номер строки</param>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public string GetCellText(int row, int column)
		{
			if (Mode)
			{
				switch (column)
				{
					case 0:
						// Keys and Values of an unchanged dictionary enumerate in the same order,
						// so the same row index gives a matching pair. An out-of-range row yields
						// an empty cell.
						try
						{ return StaticCollectionForInfo.Keys.ElementAt(row); } 
						catch { return ""; }
					case 1:
						try { return StaticCollectionForInfo.Values.ElementAt(row); } 
						catch { return ""; }
					default:
						return "";
				}
			} else
			{
				switch (column)
				{
				case 0:
					// Column indices follow the order of InitColumns and of the connection
					// headers. A null field exports as an empty string.
					return StaticCollectionForConnections[row].ProcessID ?? "";

				case 1:
					return StaticCollectionForConnections[row].User ?? "";

				case 2:
					return StaticCollectionForConnections[row].Database ?? "";

				case 3:
					return StaticCollectionForConnections[row].Status ?? "";

				case 4:
					return StaticCollectionForConnections[row].Transactions ?? "";

				case 5:
					return StaticCollectionForConnections[row].Command ?? "";
						
				case 6:
					return StaticCollectionForConnections[row].Application ?? "";

				case 7:
					return StaticCollectionForConnections[row].WaitTime ?? "";

				case 8:
					return StaticCollectionForConnections[row].CPU ?? "";

				case 9:
					return StaticCollectionForConnections[row].IO ?? "";

				case 10:
					return StaticCollectionForConnections[row].MemoryUsage ?? "";

				case 11:
					return StaticCollectionForConnections[row].LoginTime ?? "";

				case 12:
					return StaticCollectionForConnections[row].LastBatch ?? "";

				case 13:
					return StaticCollectionForConnections[row].Host ?? "";

				case 14:
					return StaticCollectionForConnections[row].NetLib ?? "";

				case 15:
					return StaticCollectionForConnections[row].NetAddress ?? "";
				
				default:
					return "";
				}
			}

		}

		/// <summary>
		/// Получение стиля таблицы
		/// </summary>
		/// <returns>Стиль</returns>
		public ExportStyle GetTableStyle()
		{
			return Style.Value.GetRegularStyle();
		}

		/// <summary>
		/// Получения стиля ячейки
		/// </summary>
		/// <param name="row">Номер строки</param>
		/// <param name="column">Номер колонки</param>
		/// <returns></returns>
		public ExportStyle GetCellStyle(int row, int column)
		{
			// Row -1 is the header row.
			if (row == -1)
			{
				return Style.Value.GetHeadStyle();
			}

			return Style.Value.GetRegularStyle();
		}

		#endregion 

	}
}
