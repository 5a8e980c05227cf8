/*
 * Contract for a record that renders itself as a CSV header and row, and lists its fields given an
 * exclusion string.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces
{
    public interface IInputData
    {
        string GetCSVRow(string Delimiter);
        string GetCSVHeader(string Delimiter);

        List<string> GetFields(string Exluded = "");
    }
}
