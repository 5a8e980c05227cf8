using System;

namespace Tariscope
{
    public class TrafficCost : IComparable
    {
        #region [ Properities ] --------------------------------
        public ulong TrafficRate { get; set; }
        public double ScaleFactor { get; set; }
        #endregion

        public int CompareTo(object obj)
        {
            try
            {
                // Returns only 1 or 0, never -1, so a sort using it is not a consistent ordering.
                // A non-TrafficCost argument yields 0.
                return TrafficRate > ((TrafficCost)obj).TrafficRate ? 1 : 0;
            }
            catch
            {
                return 0;
            }
        }
    }
}
