/*
 * Contract exposing an ML.NET MLContext, a connection string, train, test, predict and model
 * output paths, data and model folders, and a replaceable data loader.
 */
using Microsoft.ML;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces
{
    public interface IEngine
    {
        string ConnectionString { get; }

        string TrainData { get; }
        string TestData { get; }
        string PredictData { get; }

        string ModelOutputData { get; }

        string DataFolder { get; }
        string ModelsFolder { get; }

        IDataLoader DataLoader { get; set; }

        MLContext Context { get; }
    }
}
