/*
 * One row of the Settings table: a string Key that is the primary key, a string Value that callers
 * parse themselves, and a description.
 */
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Database
{
    public class TariscopeDatabaseSettings
    {
        [Key]
        public string Key { get; set; }
        public string Value { get; set; }
        public string Description { get; set; }
    }
}
