namespace Tariscope
{
    /// <summary>
    /// Класс - трафик абонента.
    /// </summary>
    public class AbonentTraffic
    {
        #region [ Properities ] --------------------------------
        /// <summary>
        /// TotalAmount and Amount grow together here; any reset of Amount happens elsewhere.
        /// </summary>
        public ulong TotalAmount{get;set;}
        public ulong Amount { get; set; }
        #endregion
        #region [ методы ] -------------------------------------
        /// <summary>
        /// Добавление активного количества трафика
        /// </summary>
        /// <param name="value"></param>
        public void AddActiveAmount(ulong value)
        {
            // Locking on this lets outside code that locks the same instance block these updates.
            lock (this)
            {
                Amount += value;
                TotalAmount += value;
            }
        }
        #endregion
    }
}
