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
                // Orders by TrafficRate, returning a negative, zero or positive value.
                // A non-TrafficCost argument yields 0.
                return TrafficRate.CompareTo(((TrafficCost)obj).TrafficRate);
            }
            catch
            {
                return 0;
            }
        }
    }
}
