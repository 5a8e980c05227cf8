/*
 * Declares the callback signature that receives TCXConnectionEventArgs for connection events.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
    #region TCXConnection Event Handler
    public delegate void TCXConnectionEventHandler(object sender, TCXConnectionEventArgs e);
	#endregion

}
