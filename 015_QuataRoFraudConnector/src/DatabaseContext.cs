/*
 * Builds one loader, one data manager and one notificator from the connection settings and hands
 * them out through getters, so callers work only against the interfaces. The constructor picks the
 * implementations by source, and Dispose releases the loader and the manager.
 */
using QuataRo.Fraud.Connector.Interfaces;
using QuataRo.Fraud.Connector.Managers;
using QuataRo.Fraud.Models;
using System;
using DataSource = QuataRo.Fraud.Models.Enums.SourceType;

namespace QuataRo.Fraud.Connector
{
      public class DatabaseContext : IDisposable
      {
            private readonly IDataLoader DataLoader;
            private readonly INotificator Notificator;
            private readonly IDataManager DataManager;

            public DatabaseContext(ConnectionSettings Settings)
            {
                  // Tariscope shares its branch with default, so any source value, known or not,
                  // gets the Tariscope implementations, all three built from the same connection
                  // string.
                  switch (Settings.Source)
                  {
                        case DataSource.Tariscope:
                        default:
                              DataLoader = new TariscopeDataLoader(Settings.ConnectionString);
                              DataManager = new TariscopeDataManager(Settings.ConnectionString);
                              Notificator = new TariscopeNotificator(Settings.ConnectionString);
                              break;
                  }
            }

            public IDataLoader GetLoader()
            {
                  return DataLoader;
            }

            public IDataManager GetManager()
            {
                  return DataManager;
            }

            public INotificator GetNotificator()
            {
                  return Notificator;
            }

            public void Dispose()
            {
                  if (DataLoader != null) DataLoader.Dispose();
                  if (DataManager != null) DataManager.Dispose();
            }
      }
}
