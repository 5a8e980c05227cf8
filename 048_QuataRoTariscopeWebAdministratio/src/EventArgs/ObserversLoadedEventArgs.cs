namespace QuataRo.Tariscope.WebAdministration.Managers.EventArgs
{
	/// <summary>
	/// Этот делегат используется для обработки событий, связанных с окончанием загрузки обсерверов
	/// </summary>
	public delegate void ObserversLoadedEventHandler(object sender, ObserversLoadedEventArgs e);
	/// <summary>
	/// Has no data; it only signals that loading observers has finished.
	/// </summary>
	public class ObserversLoadedEventArgs : System.EventArgs
	{
	}
}
