/*
 * Holds string maps for a root level and for each named folder, plus an edit form with interval
 * settings, an auto-connect date and period, and actions keyed by integer.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ObserverScriptBundleModel
    {
        public Dictionary<string, string> Root { get; set; }
        public Dictionary<string, Dictionary<string, string>> Folders { get; set; }
        /// <summary>
        /// Both dictionaries start empty, so callers can add entries without null checks.
        /// </summary>
        public ObserverScriptBundleModel()
        {
            Root = new Dictionary<string, string>();
            Folders = new Dictionary<string, Dictionary<string, string>>();
        }
    }

    public class ObserverScriptsEditModel
    {
        public int PeriodicActionInterval { get; set; }
        public System.DateTime NextSubscribersAutoConnect { get; set; }
        public int SubscribersAutoConnectPeriod { get; set; }
        public Dictionary<int,string> Actions { get; set; }
    }
}
