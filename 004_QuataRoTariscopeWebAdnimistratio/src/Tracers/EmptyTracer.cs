/*
 * Implements ITracer as a tracer that records nothing: every logging, begin, end, reset and
 * dispose call does nothing, so callers can trace without collecting any data or timing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Tracers
{
    internal class EmptyTracer : ITracer
    {
        public EmptyTracer()
        {
        }

        public void BeginTrace()
        {
        }

        public void Dispose()
        {
        }

        public void EndTrace()
        {
        }

        public TimeSpan GetElapsedTime()
        {
            // With no stopwatch to read, elapsed time is always zero.
            return TimeSpan.FromSeconds(0);
        }

        public IEnumerable<TracerRecord> GetTraceData()
        {
            // Returns an empty sequence rather than null, so callers may enumerate it directly.
            return Enumerable.Empty<TracerRecord>();
        }

        public void Log(BillingStepsEnum Step, StepResultsEnum Result)
        {
        }

        public void Log(BillingStepsEnum Step, StepResultsEnum Result, object? Data)
        {
        }

        public void Reset()
        {
        }
    }
}
