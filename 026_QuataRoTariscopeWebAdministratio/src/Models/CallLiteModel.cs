/*
 * Lightweight call record, built either empty or from the current row of a SQL data reader. It can
 * also act as a comparer that orders calls by ID, smaller IDs first.
 */
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.TCX.Models
{
   public class CallLiteModel : IComparer<CallLiteModel>
   {
      public long ID { get; set; }
      public string NumberA { get; set; }
      public string NumberB { get; set; }
      public DateTime StartTime { get; set; }

      public CallLiteModel() { }
      /// <summary>
      /// Columns are read by position, so the query must return ID, start time, number A and number
      /// B in that order, as bigint, datetime and two strings.
      /// </summary>
      public CallLiteModel(SqlDataReader rs)
      {
         ID = rs.GetInt64(0);
         StartTime = rs.GetDateTime(1);
         NumberA = rs.GetString(2);
         NumberB = rs.GetString(3);
      }

      public int Compare(CallLiteModel x, CallLiteModel y)
      {
         return x.ID > y.ID ? 1 : -1;
      }
   }
}
