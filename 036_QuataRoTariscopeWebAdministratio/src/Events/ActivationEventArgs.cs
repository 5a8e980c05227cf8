using System;

namespace QuataRo.Tariscope.WebAdministration.License.Events
{
    /// <summary>
    /// Raised when an activation lookup has received and stored a key.
    /// </summary>
    class ActivationEventArgs : EventArgs
    {
    }
}
