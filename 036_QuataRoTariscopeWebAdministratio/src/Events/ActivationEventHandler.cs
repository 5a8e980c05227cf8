/*
 * Delegate signature for activation events, taking a sender and ActivationEventArgs.
 */
namespace QuataRo.Tariscope.WebAdministration.License.Events
{
    delegate void ActivationEventHandler(object sender, ActivationEventArgs e);
}
