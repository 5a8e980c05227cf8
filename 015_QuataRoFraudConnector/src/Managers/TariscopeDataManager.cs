/*
 * Reads and writes the FraudAnalyzationData table and looks up abonents and calls over one SQL
 * Server connection per instance. Reads build records from whole rows, and saves go one record at
 * a time through a stored procedure; the list save stops at its first failure. Most methods log
 * exceptions and return an empty, partial, null, false or -1 result. IsDataExists lets exceptions
 * reach the caller.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Fraud.Connector.Interfaces;
using QuataRo.Fraud.Models;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;

namespace QuataRo.Fraud.Connector.Managers
{
      internal class TariscopeDataManager : IDataManager
      {
            private readonly SqlConnection cn;

            public TariscopeDataManager(string ConnectionString)
            {
                  cn = MSSQL.GetConnection(ConnectionString);
            }       

            /// <summary>
            /// Calls the active-abonents procedure as of now and collects the first column of each
            /// row; on an error, the IDs read so far are still returned.
            /// </summary>
            public List<int> LoadAbonentIds()
            {
                  var items = new List<int>();
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewCommand(cn, "ab_mc_abonents_getactive", true))
                        {
                              // DateTime.Now is the machine's local time, not UTC.
                              cmd.Parameters["@dt"].Value = DateTime.Now;
                              using (SqlDataReader reader = cmd.ExecuteReader())
                              {
                                    while (reader.Read())
                                    {
                                          items.Add(reader.GetInt32(0));
                                    }
                              }
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
                  return items;
            }
            /// <summary>
            /// Returns the record with this ID, or null when none matches or the query throws.
            /// </summary>
            public AnalyticData Details(long Id)
            {
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format("select * from FraudAnalyzationData where ID = {0}", Id)))
                        {
                              using (SqlDataReader reader = cmd.ExecuteReader())
                              {
                                    if (reader.HasRows && reader.Read())
                                    {
                                          return new AnalyticData(reader);
                                    }
                              }
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
                  return null;
            }

            /// <summary>
            /// Reads every stored record; a failure partway returns the rows read before it.
            /// </summary>
            public List<AnalyticData> Load()
            {
                  var items = new List<AnalyticData>();
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, "select * from FraudAnalyzationData"))
                        {
                              using (SqlDataReader reader = cmd.ExecuteReader())
                              {
                                    while (reader.Read())
                                    {
                                          items.Add(new AnalyticData(reader));
                                    }
                              }
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
                  return items;
            }

            /// <summary>
            /// Same as Load, limited to one abonent's rows, with the same partial result on
            /// failure.
            /// </summary>
            public List<AnalyticData> Load(int AbonentId)
            {
                  var items =new List<AnalyticData>();
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format("select * from FraudAnalyzationData where AbonentId = {0}", AbonentId)))
                        {
                              using (SqlDataReader reader = cmd.ExecuteReader())
                              {
                                    while (reader.Read())
                                    {
                                          items.Add(new AnalyticData(reader));
                                    }
                              }
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
                  return items;
            }

            /// <summary>
            /// Writes one record through the save procedure, passing abonent, identity, count,
            /// current count and longest duration.
            /// </summary>
            public bool Save(AnalyticData data)
            {
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewCommand(cn, "ab_fraud_analyzationsave", true))
                        {

                              cmd.Parameters["@abonentid"].Value = data.AbonentId;
                              cmd.Parameters["@did"].Value = data.DestinationIdentity;
                              cmd.Parameters["@count"].Value = data.Count;
                              cmd.Parameters["@current"].Value = data.CurrentCount;
                              cmd.Parameters["@dur"].Value = data.MaxDuration;

                              cmd.ExecuteNonQuery();
                              // Success means a positive int in the command's first parameter
                              // after execution; a value that is not an int makes the cast throw,
                              // and the catch turns that into false.
                              return (int)cmd.Parameters[0].Value > 0;
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                        return false;
                  }
            }
            /// <summary>
            /// Saves in list order and returns false at the first failed record, leaving earlier
            /// records written and later ones untried; an empty list returns true.
            /// </summary>
            public bool Save(List<AnalyticData> data)
            {
                  foreach(AnalyticData d in data)
                  {
                        if(!Save(d))
                        {
                              return false;
                        }
                  }
                  return true;
            }

            /// <summary>
            /// Removes every analytic record; errors are logged and not reported to the caller.
            /// </summary>
            public void Clear()
            {
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, "delete from FraudAnalyzationData"))
                        {
                              cmd.ExecuteNonQuery();
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
            }

            /// <summary>
            /// There is no try block, so connection or query errors propagate, unlike in the other
            /// methods here.
            /// </summary>
            public bool IsDataExists()
            {
                  using (SqlCommand cmd = MSSQL.NewQuery(cn, "select Count(ID) as Count from FraudAnalyzationData"))
                  {
                        return Convert.ToInt32(cmd.ExecuteScalar()) > 0;
                  }
            }

            /// <summary>
            /// Returns -1 in three cases: the call row has no abonent (ISNULL), no row matches the
            /// ID so ExecuteScalar gives null, or the query throws.
            /// </summary>
            public int GetAbonentId(long CallId)
            {
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format("select ISNULL(FromAbonentID, -1) as ID from Calls where ID= {0}", CallId)))
                        {
                              var result = cmd.ExecuteScalar();
                              return result == null ? -1 : (int)result;
                        }
                  }
                  catch (Exception e)
                  {
                        Logger.Exception(e);
                  }
                  return -1;
            }
            /// <summary>
            /// Closes and disposes the shared connection.
            /// </summary>
            public void Dispose()
            {
                  if (cn != null)
                  {
                        cn.Close();
                        cn.Dispose();
                  }
            }

      }
}
