/*
 * Records billing steps with a result and optional data, times a trace between BeginTrace and
 * EndTrace, and returns the collected records; DefaultKernel logs rate date and rate value errors
 * through it.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces
{
    public interface ITracer : IDisposable
    {
        void Reset();
        void BeginTrace();
        void EndTrace();
        TimeSpan GetElapsedTime();
        void Log(BillingStepsEnum Step, StepResultsEnum Result);
        void Log(BillingStepsEnum Step, StepResultsEnum Result, Object Data);

        IEnumerable<TracerRecord> GetTraceData();
    }

}
