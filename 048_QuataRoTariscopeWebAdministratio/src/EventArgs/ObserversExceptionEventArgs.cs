using System;

namespace QuataRo.Tariscope.WebAdministration.Managers.EventArgs
{
	/// <summary>
	/// Этот делегат используется для обработки событий, связанных с исключениями при загрузке обсерверов
	/// </summary>
	public delegate void ObserversExceptionEventHandler(object sender, ObserversExceptionEventArgs e);

	/// <summary>
	/// Carries the operation name and exception for a failure raised while loading observers.
	/// </summary>
	public class ObserversExceptionEventArgs : System.EventArgs
	{
		#region Properties

		/// <summary>
		/// Название операции, в процессе выполнения которой произошло исключение
		/// </summary>
		public String Operation { get; private set; }

		/// <summary>
		/// Информация об исключении
		/// </summary>
		public Exception Exception { get; private set; }

		#endregion

		#region Ctors

		/// <summary>
		/// Инициализирует новый экземпляр класса.
		/// </summary>
		public ObserversExceptionEventArgs(String Operation, Exception Exception)
		{
			this.Operation = Operation;
			this.Exception = Exception;
		}

		#endregion
	}
}
