/*
 * Describes the criteria of a call data view: a source and a destination, places, lists of numeric
 * codes for direction, type, record type, termination reason, category and day type, text ranges
 * for cost, time of day, duration and Tta, and the period, nodes and PBXs.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    [Serializable]
    public class DataViewFilter
    {
        /// <summary>
        /// Sets nothing, so every list and object stays null until assigned. Readers must treat
        /// null as a criterion that was not given.
        /// </summary>
        public DataViewFilter()
        {
        }

        public SourceDestinationModel Source { get; set; }

        public SourceDestinationModel Destination { get; set; }
        
        public string DestinationCondition { get; set; }
        public string FromPlace { get; set; }
        public string ToPlace { get; set; }

        public List<int> CallDirection { get; set; }
        
        public List<int> CallType { get; set; }

        public List<int> RecordType { get; set; }

        public List<int> TerminateReason { get; set; }
        
        public string AuthCode { get; set; }
        
        public string ProjectCode { get; set; }

        public List<int> Category { get; set; }

        /// <summary>
        /// Each From/To pair is stored as raw text and is not parsed here, nor checked that From
        /// comes before To.
        /// </summary>
        public string CostFrom { get; set; }
        public string CostTo { get; set; }

        public List<int> DayType { get; set; }
        
        public string TimeDayFrom { get; set; }
       
        public string TimeDayTo { get; set; }
       
        public string DurationFrom { get; set; }
        public string DurationTo { get; set; }

        public string TtaFrom { get; set; }
        public string TtaTo { get; set; }

        public QuataRo.Tariscope.DataViews.DataPeriod Period { get; set; }

        public List<int> Nodes { get; set; }

        public List<int> Pbxs { get; set; }
    }
}
