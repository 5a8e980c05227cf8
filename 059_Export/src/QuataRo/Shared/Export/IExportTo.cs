/*
 * An exporter contract: Save writes to a path, Cancel requests a stop, and the events report
 * progress and the outcome.
 */
using System;

namespace QuataRo.Shared.Export
{
    public interface IExportTo
    {
        event EventHandler<ProgressDataEventArgs> Progress;
        event EventHandler<SaveEventArgs> SaveFinished;

        void Cancel();
        void Save(string path);
    }
}
