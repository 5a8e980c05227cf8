/*
 * Receives one clustering prediction row: the ColumnName attributes bind the PredictedLabel,
 * Score, PCAFeatures and AbonentID columns to these fields.
 */
using Microsoft.ML.Data;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output
{
    public class ClusteringOutputData
    {
        [ColumnName("PredictedLabel")]
        public uint SelectedClusterId;
        [ColumnName("Score")]
        public float[] Distance;
        [ColumnName("PCAFeatures")]
        public float[] Location;
        [ColumnName("AbonentID")]
        public float AbonentID;
    }
}
