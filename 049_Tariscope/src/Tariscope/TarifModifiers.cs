/*
 * Immutable row of a tariff's modifier table, holding a tariff ID, a day type, a from and a to
 * time byte, and a tariff value. TarifModifiersTable builds these from columns 0 to 4, in
 * constructor order, and groups them by tariff ID.
 */
namespace Tariscope
{
    public class TarifModifiers
    {
        #region [ Private Fields ] ------------------------
        /// <summary>
        /// id тарифа
        /// </summary>
        private int tarifID;//id тарифа
        private byte dayType;
        private byte timeFrom;
        private byte timeTo;
        private decimal tarif;
        #endregion
        #region [ Get&Set ] ------------------------------------
        public int TarifID
        {
            get { return tarifID; }
        }
        public byte DayType
        {
            get { return dayType; }
        }
        public byte TimeFrom
        {
            get { return timeFrom; }
        }
        public byte TimeTo
        {
            get { return timeTo; }
        }
        public decimal Tarif
        {
            get { return tarif; }
        }
        #endregion
        public TarifModifiers(int tarID, byte DayType, byte tmFrom, byte tmTo, decimal Tar)
        {
            tarifID = tarID;
            dayType = DayType;
            timeFrom = tmFrom;
            timeTo = tmTo;
            tarif = Tar;
        }
    }
}
