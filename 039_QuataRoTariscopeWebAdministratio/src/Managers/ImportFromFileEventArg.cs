/*
 * Progress report raised before each selected country is imported. It holds the country's display
 * name, the planned total and how many countries were finished before it.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers
{
    using System;

    public class ImportFromFileEventArg : EventArgs
    {
        public int Count { get; private set; }
        public int Total { get; private set; }
        public string Country { get; private set; }

        public ImportFromFileEventArg(string Country, int Total, int Count)
        {
            this.Total = Total;
            this.Count = Count;
            this.Country = Country;
        }
    }
}
