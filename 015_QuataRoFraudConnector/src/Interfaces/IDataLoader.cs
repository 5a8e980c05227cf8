/*
 * Declares a disposable source that turns an abonent's calls over a date range into analytic data
 * and fetches one call by ID.
 */
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using System;
using System.Collections.Generic;

namespace QuataRo.Fraud.Connector.Interfaces
{
      public interface IDataLoader : IDisposable
      {
            List<AnalyticData> Load(int AbonentId, DateTime From, DateTime To, AnalyzationPeriod period, string AdditionalDirections);
            Call GetCall(long Id);
      }
}
