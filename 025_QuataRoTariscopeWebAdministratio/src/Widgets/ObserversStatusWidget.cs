/*
 * Builds a status table for every observer returned by the ObserverServerManager that
 * SetupObserversManager supplies; that call must come before Update. For each observer the table
 * holds its name, minutes since its last call, a formatted last-call time, a state label and a
 * colour. Update rebuilds all the dictionaries from scratch, keyed by a running index that is also
 * stored in Observers, so the view iterates Observers and looks each key up in the other maps. The
 * warning threshold is copied from the configuration so the view can compare it with
 * LastCallMinutes.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Managers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class ObserversStatusWidget : WidgetBase
    {
        public List<int> Observers { get; set; }
        public Dictionary<int, string> Names { get; set; }
        public Dictionary<int, double> LastCallMinutes { get; set; }
        public Dictionary<int, string> LastCallDate { get; set; }
        public Dictionary<int, string> Status { get; set; }
        public Dictionary<int, string> StatusColor { get; set; }
        public int WarningThreshold { get; set; }
        public ObserversStatusWidget() : this(-1) { }

        public ObserversStatusWidget(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resources.Resource.ObserversStatusWidgetName;
            Title = Name;
            Description = Resources.Resource.ObserversStatusWidgetDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = true;
            IsService = false;
            HasUpdateAnimation = true;
            Configuration = new ObserversStatusWidgetConfiguration();
        }

        public override string GetUID()
        {
            return "{055CFD0E-9258-4E08-B759-0AED41EC12F6}";
        }

        public override void Update()
        {
            ObserversStatusWidgetConfiguration Configuration = (this.Configuration as ObserversStatusWidgetConfiguration);
            WarningThreshold = Configuration.WarningThreshold;
            // Fresh collections on each run drop observers that have gone away since the last
            // update, and they keep Add from throwing on keys that already exist.
            Observers = new List<int>();
            Names = new Dictionary<int, string>();
            LastCallMinutes = new Dictionary<int, double>();

            Status = new Dictionary<int, string>();
            StatusColor = new Dictionary<int, string>();

            LastCallDate = new Dictionary<int, string>();

            // Keys are positions in the order GetAll returns, not observer IDs, so a given key can
            // refer to a different observer after the list changes.
            int num = 0;
            foreach (var observer in ObserversManager.GetAll())
            {
                Observers.Add(num);
                Names.Add(num, observer.ProfileName);
                // An observer with no recorded call (DateTime.MinValue) is given threshold + 1
                // minutes. With a threshold of 30 it shows 31, which puts it past the warning
                // limit like a stale observer.
                LastCallMinutes.Add(num, observer.LastCall != DateTime.MinValue ? (DateTime.Now - observer.LastCall).TotalMinutes : Configuration.WarningThreshold + 1);
                // Day and month use the current culture, while the time uses the invariant
                // culture. TimeFormat 0 gives a 12-hour clock such as 3:05:09 PM, and any other
                // value gives 24-hour time such as 15:05:09. An observer with no call shows
                // "--/--".
                LastCallDate.Add(num, observer.LastCall != DateTime.MinValue ? $"{observer.LastCall.ToString("d MMM")} {observer.LastCall.ToString(Configuration.TimeFormat == 0 ? "h:mm:ss tt" : "HH:mm:ss", CultureInfo.InvariantCulture)}" : "--/--");
                Status.Add(num, observer.State == 1 ? Resources.Resource.Online : 
                            observer.State == 2 ? Resources.Resource.Shutdown :
                            observer.State == 3 ? Resources.Resource.Launch :
                            Resources.Resource.Offline);
                // State 1 gets one colour, states 2 and 3 share a second, and every other value
                // gets a third, which matches the labels chosen just above.
                switch (observer.State)
                {
                    case 1:
                        StatusColor.Add(num, "#00CC6A");
                        break;
                    case 2:
                    case 3:
                        StatusColor.Add(num, "#0078D7");
                        break;
                    default:
                        StatusColor.Add(num, "#E74856");
                        break;
                }
                num++;
            }

        }

        public override void SetupObserversManager(ObserverServerManager ObserversManager)
        {
            this.ObserversManager = ObserversManager;
        }
    }
}
