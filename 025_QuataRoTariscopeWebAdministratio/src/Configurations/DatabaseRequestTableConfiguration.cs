/*
 * Settings holding one SQL text; its default query returns a single row with two named columns.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class DatabaseRequestTableConfiguration : IConfiguration
    {
        public string Request { get; set; } = "select 1 as Column1, 2 as Column2";

    }
}
