/*
 * Two filter histories for grid views, each holding a list of filter strings and a cursor. Every
 * added filter is ANDed onto the current one, so Prev and Next step back and forward through
 * progressively narrower filters. A cursor of -1 means no filter, and CurrentFilter yields an
 * empty string for any cursor outside the list. DetailsFilterStack also carries field flags and
 * search settings. FiltersStack instead discards entries after the cursor when adding, and it
 * holds sorting and grouping maps.
 */
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class DetailsFilterStack
    {
        /// <summary>
        /// The catch turns an out-of-range cursor, such as -1 before any filter or after Clear,
        /// into an empty string.
        /// </summary>
        public string CurrentFilter 
        { 
            get
            {
                try
                {
                    return Filters[CurrentIndex];
                }
                catch
                {
                    return "";
                }
            }
        }
        public int CurrentIndex { get; set; }
        public List<string> Filters { get; set; }
        public Dictionary<string, bool> Fields { get; set; }
        public int FiltersCount { get { return Filters.Count; } } 
        public bool DisabledRowLimit { get; set; }
        public int RowLimit { get; set; }
        public SearchItem Search { get; set; }

        public DetailsFilterStack()
        {
            Filters = new List<string>();
            Fields = new Dictionary<string, bool>();
            CurrentIndex = -1;
            Search = new SearchItem();
        }

        /// <summary>
        /// A blank filter adds nothing, yet the cursor still jumps to the last entry. Entries after
        /// the cursor are kept: with ["a","a AND b"] and the cursor at 0, Add("c") appends "a AND
        /// c" at index 2 and leaves "a AND b" at 1.
        /// </summary>
        public string Add(string Filter)
        {
            if (!string.IsNullOrWhiteSpace(CurrentFilter) && !string.IsNullOrWhiteSpace(Filter))
            {
                Filters.Add($"{CurrentFilter} AND {Filter}");
            }
            else if (string.IsNullOrWhiteSpace(CurrentFilter) && !string.IsNullOrWhiteSpace(Filter))
            {
                Filters.Add(Filter);
            }

            CurrentIndex = Filters.Count - 1;
            return CurrentFilter;
        }

        /// <summary>
        /// Clamps at the last entry; on an empty list the cursor stays at -1.
        /// </summary>
        public string Next()
        {
            CurrentIndex++;
            if (CurrentIndex >= Filters.Count)
            {
                CurrentIndex = Filters.Count - 1;
            }
            return CurrentFilter;
        }

        /// <summary>
        /// Stops at -1, where CurrentFilter is empty, meaning no filter is applied.
        /// </summary>
        public string Prev()
        {
            CurrentIndex--;
            if (CurrentIndex < -1)
            {
                CurrentIndex = -1;
            }
            return CurrentFilter;
        }

        public void Clear()
        {
            CurrentIndex = -1;
            Filters.Clear();
        }

        public void DisableAllFields() 
        {
            // The loop runs over a copy, so the dictionary being written is not the one being
            // enumerated.
            var d = new Dictionary<string, bool>(Fields);
            foreach (var x in d)
            {
                Fields[x.Key] = false;
            }
        }

        public void SetSettings(string SearchParam, string ColumnName, bool Full, bool Reg) 
        {
            Search = new SearchItem()
            {
                SearchText = SearchParam,
                SearchColumn = ColumnName,
                Full = Full,
                Reg = Reg,
            };
        }

        /// <summary>
        /// Only the text is cleared; the column and the Full and Reg flags stay as they were.
        /// </summary>
        public void ClearSearch() { Search.SearchText = string.Empty; }
    }

    public class FiltersStack
    {
        
        public int CurrentIndex { get; set; }
        public string CurrentFilter 
        { 
            get
            {
                try
                {
                    return Filters[CurrentIndex];
                }
                catch
                {
                    return "";
                }
            }
        }

        public List<string> Fields { get; private set; }
        public List<string> Filters { get; private set; }
        public Dictionary<string, bool> Sorting { get; set; }
        public Dictionary<string, GroupFunction> Grouping { get; set; }
        public int FiltersCount { get { return Filters.Count; } }
        public bool DisabledRowLimit { get; set; }
        public int RowLimit { get; set; }
        public FiltersStack()
        {
            Fields = new List<string>();
            Filters = new List<string>();
            Sorting = new Dictionary<string, bool>();
            Grouping = new Dictionary<string, GroupFunction>();
            CurrentIndex = -1;
        }


        public string Add(string Filter)
        {
			// Drops every entry after the cursor before appending. With three entries and the
			// cursor at 0, two are removed and "a AND x" becomes index 1. With the cursor at -1
			// the whole list is removed.
			Filters.RemoveRange(CurrentIndex + 1, Filters.Count - CurrentIndex - 1);

			if (!string.IsNullOrWhiteSpace(CurrentFilter) && !string.IsNullOrWhiteSpace(Filter))
			{
				Filters.Add($"{CurrentFilter} AND {Filter}");
			}
			else if (string.IsNullOrWhiteSpace(CurrentFilter) && !string.IsNullOrWhiteSpace(Filter))
			{
				Filters.Add(Filter);
			}

			// If Filter was blank nothing was appended, so this leaves the cursor on the last kept
			// entry.
			CurrentIndex = Filters.Count - 1;
            return CurrentFilter;
        }

		/// <summary>
		/// Appends Filter as given, with no AND onto the current filter, no truncation and no blank
		/// check.
		/// </summary>
		public string AddWithoutHistory(string Filter)
		{
			Filters.Add(Filter);
			CurrentIndex = Filters.Count - 1;
			return CurrentFilter;
		}

		public string Next()
        {
            CurrentIndex++;
            if(CurrentIndex >= Filters.Count) 
            {
                CurrentIndex = Filters.Count - 1;
            }
            return CurrentFilter;
        }

        public string Prev()
        {
            CurrentIndex--;
            if (CurrentIndex < -1)
            {
                CurrentIndex = -1;
            }
            return CurrentFilter;
        }

        public void Clear()
        {
            CurrentIndex = -1;
            Filters.Clear();
        }
    }
}
