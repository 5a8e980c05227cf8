/*
 * Opens one SqlConnection from the stored connection string on the first Instance call, wraps it
 * in a ClassicDataAccesLayer, and returns that same object on every later call. Dispose releases
 * the layer if one was created.
 */
using System;
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Extensions;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Legacy
{
    public class ClassicDataAccesLayerFactory : IDataAccessFactory, IDisposable
    {

        private readonly string ConnectionString;
        private ClassicDataAccesLayer DAL;

        public ClassicDataAccesLayerFactory(string ConnectionString)
        {
            this.ConnectionString = ConnectionString;
        }

        public IDataAccess Instance()
        {

            if (DAL == null)
            {
                var con = new SqlConnection(ConnectionString);
                // Open runs before DAL is assigned, so if the server cannot be reached this
                // throws, DAL stays null and the next Instance call tries again.
                con.Open();
                DAL = new ClassicDataAccesLayer(con);
            }
            return DAL;
        }

        public void Dispose()
        {
            DAL?.Dispose();
        }
    }
}
