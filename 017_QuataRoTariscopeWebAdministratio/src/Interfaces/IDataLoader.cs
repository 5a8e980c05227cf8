/*
 * Contract for loading input records over a Begin to End range, for all or chosen abonent IDs,
 * saving them as CSV with a chosen delimiter, and fetching one abonent's data for a range.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces
{
    public interface IDataLoader
    {
        DateTime Begin { get; }
        DateTime End { get; }

        string ConnectionString { get; }

        List<IInputData> Data { get; }

        void Load();
        void Load(List<int> abonents);

        void SaveCSV(string FilePath, string Delimiter = ",");

        IInputData GetDataForAbonent(int Id, DateTime Begin, DateTime End);
    }
}
