/*
 * Trains, stores and runs regression models that forecast MaxSilence from SilenceCycleInputData
 * rows, with one model file per PBX id. LoadData writes a train or test CSV through
 * SilenceCycleDataLoader. TrainModel fits a model from the train CSV, and SaveModel and LoadModel
 * move it to and from disk. Model and Schema are shared fields, so TrainModel or LoadModel has to
 * run before SaveModel or Predict. GetTestRows reads the CSV that a test LoadData call wrote.
 */
using Microsoft.ML;
using Microsoft.ML.Trainers.FastTree;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine
{
    public class SilenceCycleEngine : IEngine
    {
        private ITransformer Model;
        private DataViewSchema Schema;
        private readonly SilenceCycleProfile Settings;

        public string ConnectionString { get; }
        public string DataFolder { get; }
        public string ModelsFolder { get; }
        public string TrainData { get; }
        public string TestData { get; }
        public string PredictData { get; }
        public string ModelOutputData { get; }
        public IDataLoader DataLoader { get; set; }
        public MLContext Context { get; }

        public SilenceCycleEngine(SilenceCycleProfile Settings, string RootFolder = "", bool Clear = false)
        {
            ConnectionString = Settings.DatabaseConnectionString;
            // With no root folder, data goes under Data/Silence beside the entry assembly.
            // ModelOutputData is a format pattern, so PBX id 7 gives 7.spaim and the default -1
            // gives -1.spaim.
            DataFolder = Path.Combine(string.IsNullOrWhiteSpace(RootFolder) ? Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) : RootFolder, "Data", "Silence");
            ModelsFolder = Path.Combine(DataFolder, "Models");

            TrainData = Path.Combine(DataFolder, "train_data.csv");
            TestData = Path.Combine(DataFolder, "test_data.csv");
            PredictData = Path.Combine(DataFolder, "predict_data.csv");
            ModelOutputData = Path.Combine(ModelsFolder, "{0}.spaim");

            // Creating the models folder also creates Data/Silence; Clear only empties a folder
            // that already existed.
            if (!Directory.Exists(ModelsFolder)) Directory.CreateDirectory(ModelsFolder);
            else if (Clear) FileDeleter.DeleteAllInside(ModelsFolder);

            // A fixed seed of 0 makes training on the same data repeatable.
            Context = new MLContext(new Nullable<int>(0));
            this.Settings = Settings;
        }

        public void LoadData(DataType DataType, DateTime Begin, DateTime End, int PBXID = -1)
        {
            // A new loader is built on each call, so DataLoader holds only the latest load; any
            // type other than Train loads test data.
            DataLoader = new SilenceCycleDataLoader(Settings, Begin, End);
            string file = "";
            switch (DataType)
            {
                case DataType.Train:
                    ((SilenceCycleDataLoader)DataLoader).LoadTrain(PBXID);
                    file = TrainData;
                    break;
                default:
                    ((SilenceCycleDataLoader)DataLoader).LoadTest(PBXID, Begin, End);
                    file = TestData;
                    break;
            }

            // The old file is removed first, and the comma delimiter matches the separator that
            // TrainModel and GetTestRows read with.
            if (File.Exists(file)) File.Delete(file);
            DataLoader.SaveCSV(file, ",");
        }


        /// <summary>
        /// Save errors are logged and not rethrown, the same as in LoadModel.
        /// </summary>
        public void SaveModel(int PBXID = -1)
        {
            try
            {
                Context.Model.Save(Model, Schema, string.Format(ModelOutputData, PBXID));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        public void LoadModel(int PBXID = -1)
        {
            try
            {
                // If loading fails, Model keeps its earlier value, which is null before any
                // training or load.
                Model = Context.Model.Load(string.Format(ModelOutputData, PBXID), out Schema);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        public void TrainModel()
        {
            var trainData = Context.Data.LoadFromTextFile<SilenceCycleInputData>(TrainData, separatorChar: ',', hasHeader: true);
            // The schema is kept so that SaveModel can write it together with the model.
            Schema = trainData.Schema;

            // The label is a copy of MaxSilence, and the features are the other fields that
            // GetFields returns. The tree trainer builds 100 trees of up to 20 leaves each, with
            // at least 10 rows per leaf and a learning rate of 0.2.
            var trainingPipeline = Context.Transforms.CopyColumns("Label", nameof(SilenceCycleInputData.MaxSilence))
                                            .Append(Context.Transforms.Concatenate("Features", new SilenceCycleInputData().GetFields(nameof(SilenceCycleInputData.MaxSilence)).ToArray()))
                                            .Append(Context.Regression.Trainers.FastTreeTweedie(labelColumnName: "Label", featureColumnName: "Features", numberOfLeaves: 20, numberOfTrees: 100, minimumExampleCountPerLeaf: 10, learningRate: 0.2));

            Model = trainingPipeline.Fit(trainData);
        }

        public ForecastSilenceOutputData Predict(SilenceCycleInputData data)
        {
            // A new prediction engine is built from the current Model on each call.
            var predictionEngine = Context.Model.CreatePredictionEngine<SilenceCycleInputData, ForecastSilenceOutputData>(Model);
            return predictionEngine.Predict(data);
        }

        public IEnumerable<SilenceCycleInputData> GetTestRows()
        {
            var data = Context.Data.LoadFromTextFile<SilenceCycleInputData>(TestData, hasHeader: true, separatorChar: ',', allowSparse: false);
            // At most one day of rows is returned: the full-day length divided by the division
            // length. For example, if ToSeconds gives 86400 and 3600, that is 24 rows.
            return Context.Data.CreateEnumerable<SilenceCycleInputData>(data, false).Take(DayDivisionType.FullDay.ToSeconds() / Settings.DivisionType.ToSeconds());
        }
    }
}
