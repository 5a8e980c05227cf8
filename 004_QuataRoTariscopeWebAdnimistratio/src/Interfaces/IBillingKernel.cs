/*
 * Declares a call-rating engine: the caller injects data access and a tracer, stores the per-call
 * arguments with SetArguments, then calls the one Rate method that fits the call's kind, each
 * returning a RateResult asynchronously. In DefaultKernel the Rate methods read only what
 * SetArguments stored, so it must run first.
 */
using System;
using System.Threading.Tasks;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces
{
    internal interface IBillingKernel
    {
        void SetDAL(IDataAccess DataAccess);
        void SetTracer(ITracer Tracer);
        void SetArguments(bool UpdateAccounts, int FromAbonentID, int ToAbonentID, int? FromRateID, int? ToRateID, int InternalRateID, int FromPlanID, int ToPlanID, DateTime CallDateTime, int CallSeconds, string Originator, string Terminator, int PBXID, decimal InitialCost, CallDirection Direction);
        Task<RateResult> RateNotAswered();
        Task<RateResult> RateImported();
        Task<RateResult> RateInternal();
        Task<RateResult> RateIncoming();
        Task<RateResult> RateOutgoing();
    }

}
