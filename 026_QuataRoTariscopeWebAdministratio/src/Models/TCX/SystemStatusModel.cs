/*
 * Holds the maximum simultaneous calls and the count of active calls.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class SystemStatusModel
    {
        public int MaxSimCalls { get; set; }

        public int CallsActive { get; set; }
    }
}
