/*
 * Declares a disposable store of analytic records: clear it, save one or many, check for data,
 * load all, by ID or by abonent, list abonent IDs and find a call's abonent.
 */
using QuataRo.Fraud.Models;
using System;
using System.Collections.Generic;

namespace QuataRo.Fraud.Connector.Interfaces
{
      public interface IDataManager : IDisposable
      {
            public void Clear();
            public bool Save(List<AnalyticData> data);
            public bool Save(AnalyticData data);
            public bool IsDataExists();
            public AnalyticData Details(long Id);
            public List<AnalyticData> Load();
            public List<AnalyticData> Load(int AbonentId);
            public List<int> LoadAbonentIds();
            public int GetAbonentId(long CallId);
      }
}
