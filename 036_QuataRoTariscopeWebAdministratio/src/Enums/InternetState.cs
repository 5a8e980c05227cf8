/*
 * Four connectivity states, numbered 0 to 3 in declaration order.
 */
using QuataRo.Tariscope.WebAdministration.License.Core;

namespace QuataRo.Tariscope.WebAdministration.License.Enums
{
    public enum InternetState
    {
        Pending,
        Online,
        Offline,
        Updating
    }
}
