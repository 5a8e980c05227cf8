/*
 * Plain data holders for showing and editing views: a header-and-row container, a display model, a
 * generic view editor, and a calls-view filter form. Apart from CallsDetailsModel, the
 * constructors leave collections null, so callers assign them. The form's cost properties parse
 * their text on every read.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class CallsDetailsModel
    {
        public Dictionary<string, bool> Headers { get; set; }
        public List<object[]> Rows { get; set; }

        /// <summary>
        /// Returns the header at position i in the dictionary's enumeration order. ElementAt walks
        /// from the start on each call, and any i outside 0 to Count-1 throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public KeyValuePair<string, bool> this[int i] 
        {
            get
            {
                return Headers.ElementAt(i);    
            }
        }

        public CallsDetailsModel()
        {
            Headers = new Dictionary<string, bool>();
            Rows = new List<object[]>();
        }
    }

    public class DisplayViewModel
    {
        public List<string> Columns { get; set; }
        public List<string> RowsID { get; set; }
        public List<string> ExtraHide { get; set; }
        public Dictionary<string, bool> RowsSort {get; set;}
        public Dictionary<string, string> RowsGroup { get; set; }
        public List<string> RowsType { get; set; }
        public List<object[]> Rows { get; set; }
        public string Filter { get; set; }

        /// <summary>
        /// Every list and dictionary starts null and must be assigned before use.
        /// </summary>
        public DisplayViewModel()
        {
        }
    }

    public class EditAnyViewModel
    {
        public string OldName { get; set; }
        public string Name { get; set; }
        public string Owner { get; set; }
        public string Group { get; set; }
        public string Path { get; set; }
        public ViewTypeModel Type { get; set; }
        public string Filter { get; set; }
        public string BaseFilter { get; set; }
        public int RowLimit { get; set; }
        public Dictionary<string, ViewFieldModel> Fields { get; set; }
        public List<ViewFieldModel> Sorting { get; set; }
        public List<ViewFieldModel> Grouping { get; set; }

        /// <summary>
        /// All members start at their defaults: null strings and collections, zero RowLimit and the
        /// first ViewTypeModel value.
        /// </summary>
        public EditAnyViewModel()
        {
        }
    }

    public class EditCallsViewModel
    {
        public string Name { get; set; }
        
        public string DevicesHidden { get; set; }
        public string Devices { get; set; }
        
        public CallsViewPeriod Period { get; set; }
        public DateTime? From { get; set; }
        public DateTime? To { get; set; }
        public int? YearNumber { get; set; }
        public int? YMonthNumber { get; set; }
        public bool PeriodFromEnable { get; set; }
        public bool PeriodToEnable { get; set; }
        
        public CallsSourceDestinationType Source { get; set; }
        public string SourceText { get; set; }
        public string SourceTextHidden { get; set; }
        
        public int SourceAndDestination { get; set; }

        public CallsSourceDestinationType Destination { get; set; }
        public string DestinationText { get; set; }
        public string DestinationTextHidden { get; set; }

        public string FromCity { get; set; }
        public string ToCity { get; set; }

        public List<int> Directions { get; set; }
        public List<int> CallTypes { get; set; }
        public List<int> RecordTypes { get; set; }
        public List<int> TerminationReasonCodes { get; set; }
        public string AuthCode { get; set; }

        public List<int> Categories { get; set; }
        /// <summary>
        /// Parses CostFromStr on each read, and blank or unparseable text gives null rather than an
        /// error. Commas become dots, so "12,50" and "12.50" both give 12.50. However, "1,234.5"
        /// turns into "1.234.5", which fails to parse and gives null.
        /// </summary>
        public decimal? CostFrom
        {
            get
            {
                if (string.IsNullOrWhiteSpace(CostFromStr))
                    return null;

                if (!decimal.TryParse(CostFromStr.Replace(',', '.'), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out decimal cf))
                    return null;

                return cf;
            }
        }
        /// <summary>
        /// Applies the same parsing as CostFrom to CostToStr.
        /// </summary>
        public decimal? CostTo
        {
            get
            {
                if (string.IsNullOrWhiteSpace(CostToStr))
                    return null;

                if (!decimal.TryParse(CostToStr.Replace(',', '.'), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out decimal ct))
                    return null;

                return ct;
            }
        }
        /// <summary>
        /// These raw strings are what binding fills; CostFrom and CostTo only read them.
        /// </summary>
        public string CostFromStr { get; set; }
        public string CostToStr { get; set; }
        public List<int> DayTypes { get; set; }
        public string DayFrom { get; set; }
        public string DayTo { get; set; }
        public bool DayFromEnabled { get; set; }
        public bool DayToEnabled { get; set; }
        public int CallDurationFrom { get; set; }
        public int CallDurationTo { get; set; }
        public bool CallDurationFromEnabled { get; set; }
        public bool CallDurationToEnabled { get; set; }
        public int CallRingFrom { get; set; }
        public int CallRingTo { get; set; }
        public bool CallRingFromEnabled { get; set; }
        public bool CallRingToEnabled { get; set; }

        /// <summary>
        /// Defaults to 1000 rows when nothing sets it.
        /// </summary>
        public int RowLimit { get; set; } = 1000;

        public int ThisAndBaseFilter { get; set; }
        public string BaseFilterName { get; set; }

        public string Fields { get; set; }
    }
}
