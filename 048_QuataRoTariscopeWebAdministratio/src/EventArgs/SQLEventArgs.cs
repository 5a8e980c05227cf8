using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers.EventArgs
{
	/// <summary>
	/// Этот делегат используется для обработки событий, связанных с окончанием выполнения скрипта.
	/// </summary>
	public delegate void SQLEventHandler(object sender, SQLEventArgs e);
	/// <summary>
	/// Results of a script run: one message per batch, the result tables of the queries, and
	/// whether the user cancelled the run.
	/// </summary>
	public class SQLEventArgs : System.EventArgs
	{
		#region Properties

		/// <summary>
		/// Список сообщений об успешном или не успешном выполнении отдельных пакетов.
		/// </summary>
		public List<string> Messages { get; private set; }

		/// <summary>
		/// Список HTML таблиц, с результатами запросов.
		/// </summary> 
		public List<string[,]> HTMLTables { get; private set; }

		/// <summary>
		/// Отменено ли выполнение пользователем
		/// </summary>
		public bool IsCanceledByUser { get; private set; }

		#endregion

		#region Ctors

		/// <summary>
		/// Инициализирует новый экземпляр класса.
		/// </summary>
		public SQLEventArgs(List<string> Messages, List<string[,]> HTMLTables, bool IsCanceledByUser)
		{
			this.Messages = Messages;
			this.HTMLTables = HTMLTables;
			this.IsCanceledByUser = IsCanceledByUser;
		}

		#endregion
	}
}
