/*
 * Reports a tariffication run: a success flag, optional trace records and the time the run took.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    public class TarifficationResult
    {
        public bool IsSuccess { get; set; }
        public List<TracerRecord>? TraceData { get; set; }
        public TimeSpan ElapsedTime { get; set; }
    }
}
