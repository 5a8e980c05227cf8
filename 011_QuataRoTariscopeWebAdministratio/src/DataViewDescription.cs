/*
 * Identifies a saved data view by a Guid, with its name, view type and owner as text.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DataViewDescription
    {
        public Guid Id { get; set; }

        public string Name { get; set; }

        public string ViewType { get; set; }
        public string Owner { get; set; }
    }
}
