/*
 * One step of a tariff's traffic scale: traffic counted up to MaxRange is weighted by ScaleFactor.
 * TrafficScaleRangesTable loads these per tariff and turns them into weighted slices of a flow.
 */
namespace Tariscope
{
    public class TrafficScaleRanges
    {
        #region [ Private Fields ] ---------------------------------
        
        private int idFromTarifSettings;
        private ulong maxRange;
        private float scaleFactor;
        #endregion
        #region [ PROPERTIES ] ---------------------------------------
        /// <summary>
        /// This is the only settable member; the range and the factor are fixed once the object is
        /// constructed.
        /// </summary>
        public int IdFromTarifSettings
        {
            get { return idFromTarifSettings; }
            set { idFromTarifSettings = value; }
        }
        public ulong MaxRange
        {
            get { return maxRange; }
        }
        public float ScaleFactor
        {
            get { return scaleFactor; }
        }
        #endregion
        #region [ methods ]-------------------------------------------
        public TrafficScaleRanges(int idInTarifSettings, ulong range, float factor)
        {
            idFromTarifSettings = idInTarifSettings;
            maxRange = range;
            scaleFactor = factor;
        } 
        #endregion
    }
}
