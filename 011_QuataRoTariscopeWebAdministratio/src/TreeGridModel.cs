using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// Object model used to get data for tree grid
    /// </summary>
    public class TreeGridModel
    {
        /// <summary>
        /// Get or set parent node id
        /// </summary>
        public string ParentId { get; set; }

        /// <summary>
        /// Get or set list of columns to search
        /// </summary>
        public List<string> SearchingColumns { get; set; }

        /// <summary>
        /// Get or set searching text
        /// </summary>
        public string SearchingText { get; set; }
    }
}
