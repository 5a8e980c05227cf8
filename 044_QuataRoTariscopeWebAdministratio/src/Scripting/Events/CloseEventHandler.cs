/*
 * Close handlers get Cancel by reference, so a value they set reaches the caller.
 */
namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Events
{
    public delegate void CloseEventHandler(ref bool Cancel);
}
