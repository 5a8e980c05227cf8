/*
 * Implements ITracer by appending a timestamped record for each Log call to an in-memory list and
 * timing with a lazily created stopwatch. BeginTrace starts or resumes timing and EndTrace pauses
 * it. Reset clears only the records, while Dispose also drops the stopwatch, so elapsed time then
 * reads zero.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Enums;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Models;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Tracers
{
    internal class SimpleTracer : ITracer
    {
        private readonly List<TracerRecord> Records;
        private Stopwatch? stopwatch;

        public SimpleTracer()
        {
            Records = new List<TracerRecord>();
        }
        
        public IEnumerable<TracerRecord> GetTraceData()
        {
            // Returns the list itself, not a copy, so later Log or Reset calls change what a
            // caller already holds.
            return Records;
        }

        public void Log(BillingStepsEnum Step, StepResultsEnum Result)
        {
            Log(Step, Result, null);
        }

        public void Log(BillingStepsEnum Step, StepResultsEnum Result, object? Data)
        {
            // Stamps each record with DateTime.Now at the moment of logging; logging works whether
            // or not BeginTrace was called.
            Records.Add(new TracerRecord()
            {
                Time = DateTime.Now,
                Step = Step,
                Result = Result,
                Data = Data
            });
        }
        
        public void Dispose()
        {
            Reset();
            if (stopwatch != null)
            {
                stopwatch.Stop();
                stopwatch = null;
            }
        }
        
        public void Reset()
        {
            Records.Clear();
        }
        
        public void BeginTrace() 
        {
            if (stopwatch == null)
            {
                stopwatch = new Stopwatch();
            }
            else
            {
                stopwatch.Stop();
            }
            // Start resumes rather than restarts, so time accumulates: Begin, 2s, End, Begin, 3s,
            // End gives 5s elapsed.
            stopwatch.Start();
        }

        public void EndTrace()
        {
            if (stopwatch != null)
            {
                stopwatch.Stop();
            }
        }
        
        public TimeSpan GetElapsedTime()
        {
            if (stopwatch != null)
            {
                return stopwatch.Elapsed;
            }
            return TimeSpan.FromSeconds(0);
        }
    }
}
