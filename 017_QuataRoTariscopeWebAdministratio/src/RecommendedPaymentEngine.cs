using Microsoft.ML;
using Microsoft.ML.Data;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Metrics;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine
{
    public class RecommendedPaymentEngine : IEngine
    {
        private ITransformer Model;
        private DataViewSchema Schema;

        public String ConnectionString { get; }
        public String TrainData { get; }
        public String TestData { get; }
        public String PredictData { get; }
        public String ModelOutputData { get; }
        public String DataFolder { get; }
        public String ModelsFolder { get; }

        public MLContext Context { get; }
        public IDataLoader DataLoader { get; set; }

        public RecommendedPaymentEngine(String ConnectionString, String RootFolder = "")
        {
            this.ConnectionString = ConnectionString;

            // With no RootFolder, files go under the entry assembly's directory, which must be
            // writable by the process.
            DataFolder = Path.Combine(String.IsNullOrWhiteSpace(RootFolder) ? Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) : RootFolder, "Data", "Predictions");
            ModelsFolder = Path.Combine(DataFolder, "Models");

            TrainData = Path.Combine(DataFolder, "train_data.csv");
            TestData = Path.Combine(DataFolder, "test_data.csv");
            PredictData = Path.Combine(DataFolder, "predict_data.csv");
            // "{0}" is filled with NumberOfClusters in SaveModel and LoadModel, so 3 gives
            // "Models/3.spaim".
            ModelOutputData = Path.Combine(ModelsFolder, "{0}.spaim");

            if (!Directory.Exists(ModelsFolder))
                Directory.CreateDirectory(ModelsFolder);

            // Seed 0 makes training repeatable, so the same CSV always gives the same model and
            // metrics.
            Context = new MLContext(0);
        }

        public Models.Metrics.ModelReegressionTestOutputMetrics TestModel()
        {
            // Evaluates the current Model against test_data.csv, so TrainModel or LoadModel and
            // the Test LoadData must have run first.
            var metrics = Evaluate(Context, Model);
            return new Models.Metrics.ModelReegressionTestOutputMetrics(
                        metrics.LossFunction,
                        metrics.MeanAbsoluteError,
                        metrics.MeanSquaredError,
                        metrics.RootMeanSquaredError,
                        metrics.RSquared
                    );
        }

        /// <summary>
        ///  Method to load and save DataSource with Dates between two given DateTimes.
        /// </summary>
        /// <param name="Abonents">List of Abonent Ids to predict the charges for.</param>
        /// <param name="DataType">if DataType is Train, the 'train_data.csv' will be overwriten, else if DataType is Test the 'test_data.csv' will be overwriten.</param>
        /// <param name="Begin">The Begin Date for Input Data.</param>
        /// <param name="End">The End Date for Input Data.</param>
        public void LoadData(List<Int32> Abonents, DataType DataType, DateTime Begin, DateTime End)
        {
            DataLoader = new PredictionDataLoader(Begin, End, ConnectionString);
            DataLoader.Load(Abonents);

            // Any DataType other than Train writes to test_data.csv, and this overload does not
            // delete the old file first.
            DataLoader.SaveCSV(DataType == DataType.Train ? TrainData : TestData, ",");
        }

        public void LoadData(DataType DataType, DateTime Begin, DateTime End)
        {
            DataLoader = new PredictionDataLoader(Begin, End, ConnectionString);
            DataLoader.Load();

            // Predict is not handled here: every DataType other than Train goes to test_data.csv.
            var file = DataType == DataType.Train ? TrainData : TestData;
            if (System.IO.File.Exists(file))
                System.IO.File.Delete(file);

            DataLoader.SaveCSV(file, ",");
        }

        public void TrainModel()
        {
            Model = Train(Context);
        }

        /// <summary>
        /// Trains the Linear 'Label' (Next Month Charge) Regression on observation 'Features' (Client Class, Month Of The Year, Month Charge Cost)
        /// </summary>
        private ITransformer Train(MLContext mlContext)
        {
            IDataView dataView = mlContext.Data.LoadFromTextFile<PredictionInputData>(TrainData, separatorChar: ',', hasHeader: true);

            // The schema is kept so SaveModel can store it with the model; LoadModel replaces it
            // from the file.
            Schema = dataView.Schema;
            // The label is copied from MonthCharge and every other field forms Features, so the
            // current month's charge is the target.
            var pipeline = mlContext.Transforms.CopyColumns(outputColumnName: "Label", inputColumnName: "MonthCharge")
                .Append(mlContext.Transforms.Concatenate("Features", new PredictionInputData().GetFields("MonthCharge").ToArray()))
                .Append(mlContext.Regression.Trainers.Sdca());

            return pipeline.Fit(dataView);
        }

        /// <summary>
        /// Evaluatues the 'Regression' Trainer with 'Loss Function', 'Mean Absolute Error', 'Mean Squared Error', 'Root Mean Squared Error' and 'R^2 Metric'. 
        /// <para>
        /// 'R^2 Metric' - Values Around 1 are preferred (Usually Above 0.98).<br/>
        /// The error metrics - The lower the better.
        /// </para>
        /// </summary>        
        private Microsoft.ML.Data.RegressionMetrics Evaluate(MLContext mlContext, ITransformer model)
        {
            IDataView TestData = mlContext.Data.LoadFromTextFile<PredictionInputData>(this.TestData, separatorChar: ',', hasHeader: true);
            var predictions = model.Transform(TestData);

            return mlContext.Regression.Evaluate(predictions, "Label", "Score");
        }

        /// <summary>
        /// Predicts the Next Month charge based on the given 'Label' and 'Features' on 'model' transformer.
        /// </summary>
        public RecommendedPaymentOutputData MakePrediction(Int32 Id, DateTime dt)
        {
            // The loader covers the calendar month containing dt, from its first to its last day.
            DataLoader = new PredictionDataLoader(dt.FirstDay(), dt.LastDay(), ConnectionString);

            // If the loader's result is not a PredictionInputData, the "as" cast gives null to
            // SinglePrediction.
            return SinglePrediction(Context, Model, DataLoader.GetDataForAbonent(Id, dt.FirstDay(), dt.LastDay()) as PredictionInputData);
        }

        /// <summary>
        /// Makes a prediction on a Single Entity PredictionInputData.
        /// </summary>
        private RecommendedPaymentOutputData SinglePrediction(MLContext mlContext, ITransformer model, PredictionInputData data)
        {
            // A new prediction engine is built on each call, so no engine state is shared between
            // predictions.
            var predictionFunction = mlContext.Model.CreatePredictionEngine<PredictionInputData, RecommendedPaymentOutputData>(model);
            var prediction = predictionFunction.Predict(data);

            // The real and excluded charges come from the input row, not the model, so they can be
            // compared with the predicted score.
            prediction.RealCharge = data.MonthCharge_Full;
            prediction.ExcludedCharge = data.MonthCharge_Single;

            return prediction;
        }

        public void SaveModel(Int32 NumberOfClusters)
        {
            try
            {
                // The file name uses the NumberOfClusters argument even though this model is a
                // single regression; save and load must use the same number.
                Context.Model.Save(Model, Schema, String.Format(ModelOutputData, NumberOfClusters));
            }
            catch (Exception ex)
            {
                QuataRo.Shared.Logger.Logger.Exception(ex);
            }
        }

        public void LoadModel(Int32 NumberOfClusters)
        {
            try
            {
                // On failure the exception is only logged and the previous Model and Schema stay
                // in place.
                Model = Context.Model.Load(String.Format(ModelOutputData, NumberOfClusters), out Schema);
            }
            catch (Exception ex)
            {
                QuataRo.Shared.Logger.Logger.Exception(ex);
            }
        }
    }
}
