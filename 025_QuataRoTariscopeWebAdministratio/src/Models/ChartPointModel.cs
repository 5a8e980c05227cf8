/*
 * One chart point with X and Y kept as nullable strings and an optional label; the debugger shows
 * it as "Label: X - Y".
 */
using System.Diagnostics;

using Microsoft.Data.SqlClient;

using Newtonsoft.Json;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    [DebuggerDisplay("{Label}: {X} - {Y}")]
    public class ChartPointModel {
        public string? X { get; set; }
        public string? Y { get; set; }
        public string? Label { get; set; }
    }
}
