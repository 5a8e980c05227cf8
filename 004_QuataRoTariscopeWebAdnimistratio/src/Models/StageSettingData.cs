namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// data returned from db for stages of a rate
    /// </summary>
    public class StageSettingData
    {
        /// <summary>
        /// A stage with a null MaxAmount has no upper bound.
        /// </summary>
        public decimal Factor;
        public long? MaxAmount;
    }
}
