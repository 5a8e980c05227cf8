/*
 * Maps a Windows service status to its localized text from the shared ServiceControl resources.
 * The caller supplies the status, and no service is queried here.
 */
using System.ServiceProcess;

namespace FlowCollector.Applets
{
    static class ServiceState
    {
        /// <summary>
        /// Returns a string typed as object. Each of the seven named ServiceControllerStatus values
        /// has its own resource string.
        /// </summary>
        static public object GetStatusText(ServiceControllerStatus status)
        {
            string statustext = "";
            switch (status)
            {
                case ServiceControllerStatus.Stopped:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStopped;
                    break;
                case ServiceControllerStatus.StopPending:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStopPending;
                    break;
                case ServiceControllerStatus.Running:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateRunning;
                    break;
                case ServiceControllerStatus.StartPending:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateStartPending;
                    break;
                case ServiceControllerStatus.Paused:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StatePaused;
                    break;
                case ServiceControllerStatus.PausePending:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StatePausePending;
                    break;
                case ServiceControllerStatus.ContinuePending:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateContinuePending;
                    break;
                // Reached only for an integer cast to ServiceControllerStatus that matches none of
                // the named states, and such a value is reported as not installed.
                default:
                    statustext = QuataRo.Shared.Components.My.Resources.ServiceControl.StateNotInstalled;
                    break;
            }
            return statustext;

        }
    }
}
