/*
 * Loads tiered traffic scales per tariff and splits a flow's bytes into slices, each carrying the
 * scale factor that applies given the traffic already counted. LoadToTrafficScaleRanges clears and
 * refills the map from a stored procedure. GetScaleFactor reads the map and returns TrafficCost
 * slices whose rates add up to flowBytes.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;

namespace Tariscope
{
    public class TrafficScaleRangesTable
    {
        /// <summary>
        /// Tariff ID to its steps in load order; GetScaleFactor removes duplicate steps and sorts
        /// them by MaxRange.
        /// </summary>
        private SortedList<int, List<TrafficScaleRanges>> slTrafficScaleRanges = new SortedList<int, List<TrafficScaleRanges>>();
        #region [ public methods ] ---------------------------------------------
        public int LoadToTrafficScaleRanges(SqlConnection sqlConnection)
        {
            SqlDataReader rs = null;
            string sqlCommand = "ab_collector_load_tarifstages";
            int result = 0;
            int tempIDTarif = 0;
            List<TrafficScaleRanges> tempTrafficScaleRanges = null;
            
            try
            {
                slTrafficScaleRanges.Clear();

                rs = new SqlCommand(sqlCommand, sqlConnection) { CommandType = CommandType.StoredProcedure }.ExecuteReader();
                while (rs.Read())
                {
                    tempIDTarif = rs.GetInt32(0);
                    if (slTrafficScaleRanges.TryGetValue(tempIDTarif, out tempTrafficScaleRanges))
                    {
                        // Column 1 is read as a 64-bit integer cast to ulong, and column 2 as a
                        // double narrowed to float.
                        tempTrafficScaleRanges.Add(new TrafficScaleRanges(tempIDTarif, (ulong)(rs.GetInt64(1)), (float)(rs.GetDouble(2))));
                    }
                    else
                    {
                        tempTrafficScaleRanges = new List<TrafficScaleRanges>();
                        tempTrafficScaleRanges.Add(new TrafficScaleRanges(tempIDTarif, (ulong)(rs.GetInt64(1)), (float)(rs.GetDouble(2))));
                        slTrafficScaleRanges.Add(tempIDTarif, tempTrafficScaleRanges);
                    }   
                }
            }
            catch
            {
                // Any failure returns 1 with the map holding the tariffs read so far, and finally
                // closes the reader either way.
                result = 1;
            }
            finally
            {
                if (rs != null)
                {
                    rs.Close();
                }
            }
            return result;
        }
        public List<TrafficCost> GetScaleFactor(int IDTarif, ulong totalTraffic, ulong flowBytes)
        {   
            ulong tempscaledifference;
            List<TrafficScaleRanges> tempList = null;
            SortedList<ulong, double> tempScaleFactorOfListFromTariff = new SortedList<ulong, double>();
            SortedList<ulong, double> slUniqueScaleFactor = new SortedList<ulong, double>();
            List<TrafficCost> listTrafficCost = new List<TrafficCost>();
            if (slTrafficScaleRanges.TryGetValue(IDTarif, out tempList))
            {
                foreach (TrafficScaleRanges rec in tempList)
                {
                    // For steps with the same MaxRange, the first factor read is kept and later
                    // ones are only traced.
                    if (slUniqueScaleFactor.ContainsKey(rec.MaxRange))
                    {
                        //нав и ошибки в базе - возможно генерация исключения
                        Trace.WriteLine("Тарификация.подсчёт ступенчатой стоимости. Шаг " + rec.MaxRange.ToString() + "-" + rec.ScaleFactor.ToString() + " уже есть! Тут нав и ошибка");
                    }
                    else
                    { 
                        slUniqueScaleFactor.Add(rec.MaxRange, rec.ScaleFactor); 
                    }
                }
                foreach (KeyValuePair<ulong, double> rec in slUniqueScaleFactor)
                {
                    // Steps below the traffic already counted are used up and are dropped; a step
                    // equal to totalTraffic is kept and yields a 0-byte slice.
                    if (rec.Key >= totalTraffic)
                        tempScaleFactorOfListFromTariff.Add(rec.Key, rec.Value);
                }
                if (tempScaleFactorOfListFromTariff.Count > 0)
                {
                    for (int i = 0; i < tempScaleFactorOfListFromTariff.Count; i++)
                    {
                        // Example: steps 100 at 2.0 and 300 at 1.5, totalTraffic 50 and flowBytes
                        // 400 give 50 bytes at 2.0, then 200 at 1.5, leaving 150.
                        tempscaledifference = tempScaleFactorOfListFromTariff.Keys[i] - totalTraffic;
                        if (tempscaledifference <= flowBytes)
                        {
                            listTrafficCost.Add(new TrafficCost(){TrafficRate = tempscaledifference, ScaleFactor= tempScaleFactorOfListFromTariff.Values[i]});
                            flowBytes -= tempscaledifference;
                            totalTraffic += tempscaledifference;
                        }
                        else
                        {
                            listTrafficCost.Add(new TrafficCost(){TrafficRate = flowBytes, ScaleFactor = tempScaleFactorOfListFromTariff.Values[i]});
                            flowBytes = 0;
                            break;
                        }
                    }
                    // Bytes beyond the highest step are weighted at factor 1; in the example
                    // above, 150 at 1.
                    if (flowBytes > 0)
                    {
                        listTrafficCost.Add(new TrafficCost(){TrafficRate = flowBytes, ScaleFactor = 1});
                    }
                }
                else
                {
                    // When no step lies at or above totalTraffic, or the tariff is unknown, the
                    // whole flow becomes one slice at factor 1.
                    listTrafficCost.Add(new TrafficCost(){TrafficRate = flowBytes, ScaleFactor = 1});
                }
            }
            else
            { 
                listTrafficCost.Add(new TrafficCost(){TrafficRate = flowBytes, ScaleFactor = 1});
            }
            return listTrafficCost;
        } 
        #endregion
    }
}
