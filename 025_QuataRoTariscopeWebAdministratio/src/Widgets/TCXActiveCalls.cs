/*
 * Dashboard widget that shows how many calls are active on a configured 3CX device, measured
 * against its simultaneous-call limit. Update reads the device ID from TCXActiveCallsConfiguration
 * and opens a connection through TCXConnectionFactory on first use, keeping it in a field for
 * later updates. It then asks for the system status, records the active and maximum call counts,
 * turns them into a whole-number percent and picks a level name from it. When the device reports a
 * limit of zero, the widget marks itself disconnected and leaves its other values as they were.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class TCXActiveCalls : WidgetBase
    {
        /// <summary>
        /// Created on the first Update that has a positive device ID and reused on every later
        /// call. It stays null while the factory returns no connection, so the next Update tries
        /// again.
        /// </summary>
        private TCXConnection connection;

        public int CurrentCalls { get; set; }
        public int MaxCalls { get; set; }
        public string ClassName { get; set; }
        public int ViewType { get; set; }
        public int Percent { get; set; }
        public bool IsConnected { get; set; }

        public TCXActiveCalls() : this(-1)
        {
        }

        public TCXActiveCalls(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.TCXActiveCallsName;
            Title = Name;
            Description = Resource.TCXActiveCallsDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            IsAlwaysAutoRefresh = true;
            HasUpdateAnimation = false;
            Configuration = new TCXActiveCallsConfiguration();
        }
        public override string GetUID()
        {
            return "{156EC478-D5D0-42F5-B8BD-FB0BB32DC36E}";
        }
        public override void Update()
        {
            var configuration = Configuration as TCXActiveCallsConfiguration;
            // With no device chosen (an ID of zero or below), Update does nothing and every
            // displayed value keeps its previous state.
            if (configuration.DeviceID > 0)
            {
                if (connection == null)
                {
                    connection = TCXConnectionFactory.GetConnection(configuration.DeviceID);
                    if (connection == null)
                    {
                        return;
                    }
                }
                SystemStatusModel Result = connection.GetSystemStatus();
                // A limit of zero is taken to mean the device is not reachable. Returning here
                // also skips the ViewType update and keeps the division below from getting a zero
                // divisor.
                if (Result.MaxSimCalls == 0)
                {
                    IsConnected = false;
                    return;
                }
                IsConnected = true;
                CurrentCalls = Result.CallsActive;
                MaxCalls = Result.MaxSimCalls;
                ViewType = configuration.ViewType;
                try
                {
                    // Integer arithmetic truncates: 45 active calls out of 60 gives 4500 / 60 =
                    // 75, and 7 out of 9 gives 700 / 9 = 77.
                    Percent = CurrentCalls * 100 / MaxCalls;
                }
                catch
                {
                    Percent = 0;
                }
                // The levels are "success" below 60 percent, "warning" from 60 to 79 and "danger"
                // at 80 or more, so the 75 from the example above lands on "warning".
                if (Percent < 60)
                {
                    ClassName = "success";
                }
                else if (Percent < 80)
                {
                    ClassName = "warning";
                }
                else
                {
                    ClassName = "danger";
                }
            }
        }
        /// <summary>
        /// Writes a status log entry that names this widget's ID together with the API part, status
        /// code and message carried by the event arguments.
        /// </summary>
        private void Connection_RequestError(object sender, TCXConnectionEventArgs e)
        {
            Logger.Status($"[Widget: { ID }] Cannot connect to 3CX API({e.APIPart}). Status: {e.StatusCode}, message: {e.Message}");
        }
    }
}
