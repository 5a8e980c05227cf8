/*
 * Event data for archive progress. The constructor takes Total before Complete, so swapping the
 * two arguments silently swaps the counts.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ArchiveProgressEventArgsModel : EventArgs
    {
        private readonly int Total;
        private readonly int Complete;
        public ArchiveProgressEventArgsModel(int Total, int Complete)
        {
            this.Complete = Complete;
            this.Total = Total;
        }
        public int GetComplete() { return Complete; }
        public int GetTotal() { return Total; }
    }
}
