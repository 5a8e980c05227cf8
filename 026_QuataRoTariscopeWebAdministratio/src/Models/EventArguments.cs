namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
    #region TCXConnection Event Handler
    public delegate void TCXConnectionEvenHandler(object sender, TCXConnectionEventArgs e);
	#endregion

}
