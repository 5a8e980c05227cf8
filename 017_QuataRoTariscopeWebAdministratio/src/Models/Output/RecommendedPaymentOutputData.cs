/*
 * Pairs a predicted charge, bound to the model's Score column, with the real and excluded charges
 * it is compared against.
 */
using Microsoft.ML.Data;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output
{
    public class RecommendedPaymentOutputData
    {
        [ColumnName("Score")]
        public float PredictedCahrge;
        public float RealCharge;
        public float ExcludedCharge;

        /// <summary>
        /// Negative results are clamped to zero. Real 100 with excluded 120 gives 0, and real 100
        /// with excluded 30 gives 70.
        /// </summary>
        public float GetRealPayment => (RealCharge - ExcludedCharge) < 0 ? 0 : (RealCharge - ExcludedCharge);
        public float GetPredictedPayment => PredictedCahrge < 0 ? 0 : PredictedCahrge;

        public RecommendedPaymentOutputData()
        {
            PredictedCahrge = 0;
            RealCharge = 0;
            ExcludedCharge = 0;
        }
    }
}
