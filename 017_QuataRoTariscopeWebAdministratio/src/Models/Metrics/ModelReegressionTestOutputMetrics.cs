/*
 * Carries five regression test figures as read-only doubles; from outside, the public constructor
 * is the only way to fill them, and it copies each argument to the property of the same name.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Metrics
{
    public class ModelReegressionTestOutputMetrics
    {
        public double Loss { get; }
        public double AbsoluteError { get; }
        public double SquaredError { get; }
        public double RMS { get; }
        public double RSquared { get; }

        private ModelReegressionTestOutputMetrics() { }

        public ModelReegressionTestOutputMetrics(double Loss, double AbsoluteError, double SquaredError, double RMS, double RSquared)
        {
            this.Loss = Loss;
            this.AbsoluteError = AbsoluteError;
            this.SquaredError = SquaredError;
            this.RMS = RMS;
            this.RSquared = RSquared;
        }
    }
}
