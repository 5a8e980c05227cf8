/*
 * Loads tariff modifier rows from a stored procedure and groups them by tariff ID, keeping row
 * order, for lookup by tariff. A load clears the map first, so a failure leaves only the groups
 * read before it and returns 1.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Tariscope
{
    public class TarifModifiersTable
    {
        #region [Private Fields]
        private SortedList<int, List<TarifModifiers>> slTarifModifiers = new SortedList<int, List<TarifModifiers>>(); 
        #endregion

        #region [ public methods ] ---------------------------------------------
        public int LoadToTarifModifiers(SqlConnection sqlConnection)
        {
            SqlDataReader rs = null;
            string sqlCommand = "ab_collector_load_tarifmodifiers";
            int result = 0;
            int tempIDTarif = 0;
            List<TarifModifiers> tempTarifModifier = null;
            TarifModifiers rec = null;
            try
            {
                slTarifModifiers.Clear();
                rs = new SqlCommand(sqlCommand, sqlConnection) { CommandType = CommandType.StoredProcedure }.ExecuteReader();
                while (rs.Read())
                {
                    tempIDTarif = rs.GetInt32(0);

                    // A null in any column makes the typed getter throw, which ends the load with
                    // 1.
                    rec = new TarifModifiers(tempIDTarif, rs.GetByte(1), rs.GetByte(2), rs.GetByte(3), rs.GetDecimal(4));
                    if (slTarifModifiers.TryGetValue(tempIDTarif, out tempTarifModifier))
                    {
                        tempTarifModifier.Add(rec);
                    }
                    else
                    {
                        tempTarifModifier = new List<TarifModifiers>();
                        tempTarifModifier.Add(rec);
                        slTarifModifiers.Add(tempIDTarif, tempTarifModifier);
                    }
                }
                rs.Close();
            }
            catch
            {
                if (rs!=null)
                rs.Close();
                return 1;
            }
            return result;
        }
        /// <summary>
        /// Returns the cached list itself rather than a copy, so a caller's changes alter the
        /// table; it returns null for a tariff with no rows.
        /// </summary>
        public List<TarifModifiers> GetTarifModifiersListByIDTarif(int ID)
        {
            List<TarifModifiers> tmpList = null;
            slTarifModifiers.TryGetValue(ID, out tmpList);
            return tmpList;
        } 
        #endregion
    }
}
