/*
 * Receives the Score column of a silence forecast; SilenceCycleEngine.Predict returns it.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output
{
    public class ForecastSilenceOutputData
    {
        public float Score { get; set; }
    }
}
