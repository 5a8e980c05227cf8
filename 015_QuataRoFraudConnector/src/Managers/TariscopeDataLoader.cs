/*
 * Reads an abonent's calls from SQL Server over one connection per instance and condenses them
 * into statistics per destination. Load walks the requested range in week or month windows and
 * turns each window's calls into one record per destination identity, with a call count and the
 * longest duration. Aggregate then merges the windows, keeping each identity's busiest-window
 * count, and AddMissings pads identities 0 to 9 with zero rows. GetCall reads a single call with
 * the same columns. Query failures are logged and give null or skipped windows instead of
 * exceptions.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Fraud.Connector.Interfaces;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using QuataRo.Tariscope.WebAdministration.Share;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Fraud.Connector.Managers
{

      internal class TariscopeDataLoader : IDataLoader
      {
            #region Queries

            /// <summary>
            /// {0} is the abonent ID, and {1} and {2} are the window bounds as quoted text. Only
            /// rows with CallDirection 3, a non-empty NumberB and a CallType other than 1 are read,
            /// each joined to its PBX's dialing codes so the number can be normalized later.
            /// </summary>
            private const string LOAD_CALLS = "select viCalls.PBXID as PBXID," +
                                                "\r\n\t                                       viCalls.FromAbonentID as AbonentID," +
                                                "\r\n\t                                       viCalls.CallDateTime as CallDateTime," +
                                                "\r\n\t                                       PBXs.LongDistanceCode as LongDistancePrefix," +
                                                "\r\n\t                                       PBXs.InternationalCode as InternationalCode," +
                                                "\r\n\t                                       PBXs.CountryCode as CountryCode," +
                                                "\r\n\t                                       PBXs.RegionalCode as AreaCode," +
                                                "\r\n\t                                       viCalls.NumberB as Destination," +
                                                "\r\n\t                                       viCalls.CallSeconds as DurationSeconds" +
                                                "\r\n                                    from viCalls" +
                                                "\r\n                                    join PBXs on PBXs.ID = viCalls.PBXID" +
                                                "\r\n                                    where " +
                                                "\r\n                                    viCalls.CallDirection = 3 and " +
                                                "\r\n                                    viCalls.FromAbonentID = {0} and" +
                                                "\r\n                                    len(viCalls.NumberB) > 0 and" +
                                                "\r\n                                    viCalls.CallDateTime between '{1}' and '{2}' and" +
                                                "\r\n                                    viCalls.CallType <> 1";
            /// <summary>
            /// Same column list as LOAD_CALLS, narrowed to the one call whose ID fills {0}.
            /// </summary>
            private const string LOAD_CALL = "select viCalls.PBXID as PBXID," +
                                                "\r\n\t                                       viCalls.FromAbonentID as AbonentID," +
                                                "\r\n\t                                       viCalls.CallDateTime as CallDateTime," +
                                                "\r\n\t                                       PBXs.LongDistanceCode as LongDistancePrefix," +
                                                "\r\n\t                                       PBXs.InternationalCode as InternationalCode," +
                                                "\r\n\t                                       PBXs.CountryCode as CountryCode," +
                                                "\r\n\t                                       PBXs.RegionalCode as AreaCode," +
                                                "\r\n\t                                       viCalls.NumberB as Destination," +
                                                "\r\n\t                                       viCalls.CallSeconds as DurationSeconds" +
                                                "\r\n                                    from viCalls" +
                                                "\r\n                                    join PBXs on PBXs.ID = viCalls.PBXID" +
                                                "\r\n                                    where viCalls.ID = {0}";
            #endregion

            /// <summary>
            /// One connection per instance, used by every query here and closed only in Dispose.
            /// </summary>
            private readonly SqlConnection cn;
            public TariscopeDataLoader(string ConnectionString)
            {
                  cn = MSSQL.GetConnection(ConnectionString);
            }

            /// <summary>
            /// Returns the first matching row as a Call, or null when the ID has no row or the
            /// query throws; the exception is only logged.
            /// </summary>
            public Call GetCall(long Id)
            {
                  try
                  {
                        using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format(LOAD_CALL, Id)))
                        {
                              using (SqlDataReader reader = cmd.ExecuteReader())
                              {
                                    if (reader.HasRows && reader.Read())
                                    {
                                          return new Call(reader);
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
            /// A destination's Count is its largest count in any single window, not a total, and
            /// the result always holds at least identities 0 through 9.
            /// </summary>
            public List<AnalyticData> Load(int AbonentId, DateTime From, DateTime To, AnalyzationPeriod period, string AdditionalDirections)
            {
                  List<AnalyticData> data = new List<AnalyticData>();
                  // Each pass covers From to From plus one period, and the loop runs while From is
                  // not past To, so the last window can reach beyond To. With a weekly period,
                  // From 1 Jan and To 10 Jan, the windows are 1–8 Jan and 8–15 Jan; From then
                  // becomes 15 Jan and the loop ends. If From is after To, no window runs and only
                  // the ten zero rows come back.
                  while (From <= To)
                  {
                        var calls = new List<Call>();
                        var dt = period == AnalyzationPeriod.Month ? From.AddMonths(1) : From.AddDays(7);
                        try
                        {
                              // The bounds use yyyyMMdd HH:mm, which SQL Server reads the same
                              // under any language date setting. BETWEEN includes both ends, so a
                              // call stamped exactly on a shared boundary is read by both adjacent
                              // windows.
                              using (SqlCommand cmd = MSSQL.NewQuery(cn, String.Format(LOAD_CALLS, AbonentId, From.ToString("yyyyMMdd HH:mm"), dt.ToString("yyyyMMdd HH:mm"))))
                              {
                                    using (SqlDataReader reader = cmd.ExecuteReader())
                                    {
                                          while (reader.Read())
                                          {
                                                calls.Add(new Call(reader));
                                          }
                                    }
                              }
                              // A null list of additional directions becomes an empty string, so
                              // the Split in CallsToAnalyticData yields an empty array instead of
                              // throwing.
                              data.AddRange(CallsToAnalyticData(calls, AdditionalDirections ?? ""));
                        }
                        catch (Exception e)
                        {
                              // A failing window is logged and dropped while later windows still
                              // run; calls read before the failure are discarded with it.
                              Logger.Exception(e);
                        }
                        // Advances by the same step used for the window end, so the windows stay
                        // contiguous.
                        From = period == AnalyzationPeriod.Month ? From.AddMonths(1) : From.AddDays(7);
                  }

                  // Windows are merged first, so AddMissings sees each identity at most once.
                  return AddMissings(Aggregate(data), AbonentId);
            }

            /// <summary>
            /// Counts calls and tracks the longest duration per destination identity within one
            /// window; each record takes its abonent from the first call with that identity.
            /// </summary>
            private List<AnalyticData> CallsToAnalyticData(List<Call> calls, string AdditionalDirections)
            {
                  var source = new List<AnalyticData>();
                  foreach (var call in calls)
                  {
                        //Fill up source with data
                        var destination = NumberFunctions.NormalizeNumber(call.Destination,
                                                                              call.CountryCode,
                                                                              call.AreaCode,
                                                                              call.LongDistancePrefix,
                                                                              call.InternationalCode
                                                                          );
                        // The number is normalized with the PBX's own codes before it is mapped to
                        // an identity. The comma-separated additional directions, with empty
                        // entries dropped, are passed to that mapping.
                        var did = NumberFunctions.GetIdentity(destination, call.CountryCode, call.AreaCode, AdditionalDirections.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                        var item = source.FirstOrDefault(x => x.DestinationIdentity == did);
                        // A match means this destination was already called in this window.
                        if (item != null)
                        {
                              item.Count += 1;
                              if (call.DurationSeconds > item.MaxDuration)
                              {
                                    item.MaxDuration = (long)call.DurationSeconds;
                              }
                        }
                        else
                        {
                              // The first call for an identity starts its record with a count of 1
                              // and that call's duration.
                              source.Add(new AnalyticData
                              {
                                    AbonentId = call.AbonentID,
                                    Count = 1,
                                    DestinationIdentity = did,
                                    CurrentCount = 0,
                                    MaxDuration = (long)call.DurationSeconds
                              });
                        }
                  }
                  return source;
            }

            /// <summary>
            /// Merges the per-window records by identity. Identity 3 with 4 calls in one week and 6
            /// in the next becomes Count 6, its MaxDuration is the larger of both windows' maxima,
            /// and its AbonentId is the smallest one seen.
            /// </summary>
            private List<AnalyticData> Aggregate(List<AnalyticData> data)
            {
                  var result = new List<AnalyticData>();
                  foreach (var item in data.GroupBy(x => x.DestinationIdentity))
                  {
                        result.Add(new AnalyticData
                        {
                              AbonentId = item.Min(x => x.AbonentId),
                              Count = item.Max(x => x.Count),
                              CurrentCount = 0,
                              DestinationIdentity = item.Key,
                              MaxDuration = item.Max(x => x.MaxDuration)
                        });
                  }
                  return result;
            }

            /// <summary>
            /// Adds a zero record for each identity 0 to 9 that is not yet present, stamped with
            /// the requested abonent, and returns the same list it was given.
            /// </summary>
            private List<AnalyticData> AddMissings(List<AnalyticData> data, int AbonentId)
            {
                  for (int i = 0; i < 10; i++)
                  {
                        if (data.FirstOrDefault(x => x.DestinationIdentity == i) == null)
                        {
                              data.Add(new AnalyticData
                              {
                                    AbonentId = AbonentId,
                                    DestinationIdentity = i,
                                    Count = 0,
                                    CurrentCount = 0,
                                    MaxDuration = 0
                              });
                        }
                  }
                  return data;
            }

            /// <summary>
            /// Closes and disposes the connection shared by every query of this loader.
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
