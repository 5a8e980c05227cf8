/*
 * Supplies IDataAccess instances and is itself disposable.
 */
using System;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces
{
    public interface IDataAccessFactory : IDisposable
    {
         IDataAccess Instance();
    }
}
