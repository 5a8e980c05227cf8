/*
 * Handler signature for TCPServer.OnCall, which receives the positive id read from a client.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Events
{
    delegate void NewCallEventHandler(object sender, NewCallEventArgs e);
}
