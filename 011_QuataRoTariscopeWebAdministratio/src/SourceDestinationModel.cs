/*
 * Serializable selection for one end of a filter: a string id, a numeric type and display text.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    [Serializable]
    public class SourceDestinationModel
    {
        public string Id { get; set; }
        public int Type { get; set; }
        public string Text { get; set; }
    }
}
