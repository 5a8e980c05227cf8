/*
 * Flow-control choices for a serial link: none, software, hardware, or both.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    public enum HandshakeEnum
    {
        None,
        XOnXOff,
        RequestToSend,
        RequestToSendXOnXOff
    }
}
