/*
 * Holds one trace entry: when it was logged, the billing step, the step result and an optional
 * payload.
 */
using System;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class TracerRecord
    {
        public DateTime Time;
        public Enums.BillingStepsEnum Step;
        public Enums.StepResultsEnum Result;
        public object? Data;
    }
}
