/*
 * Loads per-provider calendars of special dates, each with a day-type byte, and classifies a date
 * for tariffing. GetDayType first looks for the exact date. It then looks for the same month and
 * day moved to year 3000, which acts as a yearly entry. Otherwise it falls back to 1 for a
 * weekday, 2 for Saturday and 3 for Sunday. An unknown provider gives 0.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Data.SqlClient;
using System.Data;

namespace Tariscope
{
    public class DateModifiers
    {
        #region [ PrivateFields ] ---------------------------

        /// <summary>
        /// Provider ID (column 2) to date (column 0) and day type (column 1). Lookups compare the
        /// whole DateTime, time included.
        /// </summary>
        public SortedList<int, SortedList<DateTime, byte>> slDateModifiers = new SortedList<int, SortedList<DateTime, byte>>();
        
        #endregion
               
        #region [ public methods ] --------------------------
        public int LoadToDateModifiers(SqlConnection sqlConnection)
        {
            SqlDataReader rs = null;
            string sqlCommand = "ab_collector_load_datemodifiers";
            try
            {
               slDateModifiers.Clear();
               rs = new SqlCommand(sqlCommand, sqlConnection) { CommandType = CommandType.StoredProcedure }.ExecuteReader();

               while (rs.Read())
               {
                   SortedList<DateTime, byte> tempdtblsortedlist;
                   if (slDateModifiers.TryGetValue(rs.GetInt32(2), out tempdtblsortedlist))
                   {
                       // A repeated date for one provider makes Add throw, which ends the load
                       // with 1 and keeps the providers read so far.
                       tempdtblsortedlist.Add(rs.GetDateTime(0), rs.GetByte(1));
                   }
                   else
                   {
                       tempdtblsortedlist = new SortedList<DateTime, byte>();
                       tempdtblsortedlist.Add(rs.GetDateTime(0),rs.GetByte(1));
                       slDateModifiers.Add(rs.GetInt32(2), tempdtblsortedlist );
                       tempdtblsortedlist = null;//мусорщику на растерзание отдаём, все остальное поймает GC
                    }                    
               }
               rs.Close();
            }
            catch (Exception ex)
            {
                if (rs != null)
                   rs.Close();
                // Debug.Print runs only in builds with DEBUG defined, so in other builds the
                // return value 1 is the only signal of failure.
                Debug.Print("[error]: LoadToDateModifiers>> " + ex.Message);
                return 1;
            }
            return 0;
        }
        /// <summary>
        /// Example: with no entries for a provider, a Saturday returns 2, while a year-3000 entry
        /// with the same month and day wins over the weekday rule.
        /// </summary>
        public byte GetDayType(DateTime flowDate, int ProviderID)
        {   
            byte result = 0;
            SortedList<DateTime, byte> tempList;
            if (!slDateModifiers.TryGetValue(ProviderID, out tempList))
            {
                return result;
            }
            else 
            {
                // The loader never stores a null list, but the field is public.
                if (tempList == null) 
                { 
                    return result; 
                }
                else
                {
                    if (!tempList.TryGetValue(flowDate,out result))
                    {
                        // The shifted date is used only for the yearly lookup; the weekday
                        // checked below is the one for the real date.
                        DateTime yearlyDate = flowDate.AddYears(3000 - flowDate.Year);
                        // AddYears keeps the month and day, except that 29 February becomes 28
                        // February, because year 3000 is not a leap year.
                        if (!tempList.TryGetValue(yearlyDate, out result))
                        {
                            //запуск вычисления - пн-пт - рабочий день, сб-вс - выходной
                            if (flowDate.DayOfWeek == DayOfWeek.Saturday)
                            {
                                return 2; //суббота - день по льготному тарифу
                            }
                            else if (flowDate.DayOfWeek == DayOfWeek.Sunday)
                            {
                                return 3; //воскресени - день по льготному тарифу
                            }
                            else
                            {
                                return 1; //обычный будний день
                            }
                        }
                        else
                        {
                            return result;
                        }
                    }
                    else
                    {
                        return result;
                    }      
                }//end else ==null
            }//end else 
        } 
        #endregion
    }
}
