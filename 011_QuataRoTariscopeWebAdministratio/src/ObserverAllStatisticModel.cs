/*
 * Carries four integer counters with no logic: Total plus TryTo, InAction and NotInstalled.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ObserverAllStatisticModel 
    { 
        public int Total { get; set; }
        public int TryTo { get; set; }
        public int InAction { get; set; }
        public int NotInstalled { get; set; }
    }
}
