/*
 * Immutable triple of a tariff ID, a plan ID and a decimal cost, set only through the constructor.
 */
namespace Tariscope
{
    public class TarifTempCost
    {
        #region [ Private Fields ] -------------
        private int tarifID;
        private int planeID;
        /// <summary>
        /// The cost is stored as given, with no sign check or rounding.
        /// </summary>
        private decimal cost;
        #endregion
        #region [ Get&Set ]
        public int TarifID
        {
            get { return tarifID; }
        }
        public int PlaneID
        {
            get { return planeID; }
        }
        public decimal Cost
        {
            get { return cost; }
        }
        #endregion
        public TarifTempCost(int tarID, int plID, decimal sum)
        {
            tarifID = tarID;
            planeID = plID;
            cost = sum;
        }
    }
}
