/*
 * Carries three clustering quality figures as doubles, all filled by the public constructor; the
 * setters stay public, so holders can change them afterwards.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Metrics
{
    public class ModelClusteringTestOutputMetrics
    {
        public double DistanceFromCenterOfClaster { get; set; }
        public double ClusterSeparationIndex { get; set; }
        public double NormalizedMutualInformation { get; set; }

        private ModelClusteringTestOutputMetrics() { }

        public ModelClusteringTestOutputMetrics(double DistanceFromCenterOfClaster, double ClusterSeparationIndex, double NormalizedMutualInformation)
        {
            this.DistanceFromCenterOfClaster = DistanceFromCenterOfClaster;
            this.ClusterSeparationIndex = ClusterSeparationIndex;
            this.NormalizedMutualInformation = NormalizedMutualInformation;
        }
    }
}
