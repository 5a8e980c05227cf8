using Microsoft.ML;
using Microsoft.ML.Data;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Metrics;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Output;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine
{
    public class SegmentationEngine : IEngine
    {
        private readonly String CSVFolder;
        private readonly String PlotFolder;
        private readonly String CVSOutputData;
        private readonly String PlotOutputData;
        private readonly Dictionary<Int32, ITransformer> Models;
        private readonly Dictionary<Int32, DataViewSchema> Schemas;

        public String ConnectionString { get; }
        public String TrainData { get; }
        public String TestData { get; }
        public String PredictData { get; }
        public String ModelOutputData { get; }
        public String DataFolder { get; }
        public String ModelsFolder { get; }

        public MLContext Context { get; }
        public IDataLoader DataLoader { get; set; }

        /// <param name="ConnectionString">Connectionstring for DataLoads</param>
        /// <param name="RootFolder">Main folder in which folders 'Data', 'Models' and 'Plot' are contained. If empty, it will select the calling assembly directory, e.g. the Main .exe executable.</param>
        /// <param name="Clear">Whether to clear the 'Plot' and 'CSV' directories before using it.</param>
        public SegmentationEngine(String ConnectionString, String RootFolder = "", Boolean Clear = true)
        {
            this.ConnectionString = ConnectionString;

            DataFolder = Path.Combine(String.IsNullOrWhiteSpace(RootFolder) ? Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) : RootFolder, "Data", "Segmentation");
            CSVFolder = Path.Combine(DataFolder, "CSV");
            // The folder name is "Plots", but the parameter doc names it "Plot".
            PlotFolder = Path.Combine(DataFolder, "Plots");
            ModelsFolder = Path.Combine(DataFolder, "Models");

            TrainData = Path.Combine(DataFolder, "train_data.csv");
            TestData = Path.Combine(DataFolder, "test_data.csv");
            PredictData = Path.Combine(DataFolder, "predict_data.csv");

            CVSOutputData = Path.Combine(CSVFolder, "{0}.csv");
            PlotOutputData = Path.Combine(PlotFolder, "{0}.svg");
            ModelOutputData = Path.Combine(ModelsFolder, "{0}.spaim");

            // Clearing at startup removes group lists and charts from earlier runs, so GetPlots
            // and GetGroupedAbonents only see files this instance wrote. Models are never cleared
            // here.
            if (!Directory.Exists(CSVFolder))
                Directory.CreateDirectory(CSVFolder);
            else if (Clear)
                FileDeleter.DeleteAllInside(CSVFolder);

            if (!Directory.Exists(PlotFolder))
                Directory.CreateDirectory(PlotFolder);
            else if (Clear)
                FileDeleter.DeleteAllInside(PlotFolder);

            if (!Directory.Exists(ModelsFolder))
                Directory.CreateDirectory(ModelsFolder);

            Models = new Dictionary<Int32, ITransformer>();
            Schemas = new Dictionary<Int32, DataViewSchema>();

            Context = new MLContext(0);
        }

        /// <param name="DataType"><see cref="Enums.DataType.Train">'train_data.csv'</see>, <see cref="Enums.DataType.Test">'test_data.csv'</see> , <see cref="Enums.DataType.Predict">'predict_data.csv'</see> </param>
        public void LoadData(DataType DataType, DateTime Begin, DateTime End)
        {
            // This single expression maps Test, Train and everything else to their files, so any
            // other DataType writes predict_data.csv.
            var file = DataType == DataType.Test ? TestData : (DataType == DataType.Train ? TrainData : PredictData);

            DataLoader = new GroupingDataLoader(Begin, End, ConnectionString);
            DataLoader.Load();

            if (System.IO.File.Exists(file))
                System.IO.File.Delete(file);

            DataLoader.SaveCSV(file, ",");
        }

        public void TrainModel(Int32 MaxClusters)
        {
            // All saved model files are deleted before retraining, so models saved for an earlier
            // range cannot be mixed with the new ones.
            FileDeleter.DeleteAllInside(ModelsFolder);
            // Training starts at 2 groups; with MaxClusters below 2 nothing is trained and Models
            // keeps what it had.
            for (Int32 idx = 2; idx <= MaxClusters; idx++)
                Models[idx] = Train(idx);
        }

        public void CreateCustomerClusters(Int32 NumberOfCluster)
        {
            // The number of groups must be a key in Models, either from TrainModel or LoadModel;
            // otherwise the lookup throws KeyNotFoundException.
            var predictions = ClusterizeTheAbonents(NumberOfCluster);
            SaveCSV(predictions, String.Format(CVSOutputData, NumberOfCluster));
            SavePlot(predictions, String.Format(PlotOutputData, NumberOfCluster));
        }

        /// <summary>
        /// The Clustering Transformer 'k-means' Trainer is a model that leaves the continuous data unsupervised to find "patterns" within the trained data set. Unsupervised models have the "help" in a way that we give some sort of 'Features', but we don't give the model a final 'Label'
        /// as the model is supposed to find out these patterns and group all the observations into groups that have similar 'Features' (Client Class, Month Of The Year and Month Charge) on each approximate observation.<br/>
        /// <para>On this case, we are using the [Principal Component Analysis](https://en.wikipedia.org/wiki/Principal_component_analysis) or simply 'PCA'. This is some sort of dimensionality and conversion of the train/test data inputs that we use for making the Grouping predict more accurate on the given data.</para>
        /// <para>
        /// Actually, we will make sure that we can figure out how many groups of customers we should have, based on the dataset to be analyzed. So the app will consume and analyze the data and later will prompt the user to select the Number of Groups(K) to segment the customers into.
        /// </para>
        /// </summary>
        public IEnumerable<ClusteringOutputData> ClusterizeTheAbonents(Int32 NumberOfCluster)
        {
            // Groups are assigned to rows of predict_data.csv, so LoadData with Predict must have
            // run first.
            var data = GetData(PredictData);
            var prediction = Models[NumberOfCluster].Transform(data);

            // ToArray materialises the results once, because SaveCSV and SavePlot each enumerate
            // them again.
            return Context.Data.CreateEnumerable<ClusteringOutputData>(prediction, false).ToArray();
        }

        public ModelClusteringTestOutputMetrics TestModel(Int32 NumberOfCluster)
        {
            var metrics = Evaluate(Models[NumberOfCluster]);
            return new ModelClusteringTestOutputMetrics(
                        metrics.AverageDistance, 
                        metrics.DaviesBouldinIndex, 
                        metrics.NormalizedMutualInformation
                    );
        }

        private ITransformer Train(Int32 NumberOfClusters)
        {
            var dataView = GetData(TrainData);

            // The schema is stored per group count so SaveModel can write each model with its own
            // input schema.
            if (Schemas.ContainsKey(NumberOfClusters))
                Schemas[NumberOfClusters] = dataView.Schema;
            else
                Schemas.Add(NumberOfClusters, dataView.Schema);

            // Features is normalised in place; PCA writes a separate 2-value PCAFeatures column,
            // while KMeans reads the normalised Features.
            var pipeline = Context.Transforms.NormalizeLpNorm("Features")
                .Append(Context.Transforms.ProjectToPrincipalComponents("PCAFeatures", "Features", rank: 2))
                .Append(Context.Clustering.Trainers.KMeans("Features", numberOfClusters: NumberOfClusters));

            return pipeline.Fit(dataView);
        }

        /// <summary>
        /// Evaluatues the 'Clustering' Trainer with 'Average Distance', 'Davies Bouldin Index' and 'Normalized Mutual Information'. These metrics are useful to see and evaluate how good the quality of your clusters of customers are.<br/>
        /// <br/>
        /// 'Average Distance' - Will measure the average 'distance' of each point within the same cluster. This metrics goes from 0 to 1, where the closer to 0 is the better, as it means the cluster is more dense.<br/>
        /// 'Davies Bouldin Index' - This will measure how compact the clusters are compared to how far away they are from each other. The smaller this metric is the better, as it will mean the classification is better at distinguishing between the groups.<br/>
        /// 'Normalized Mutual Information' - This metric, that goes from 0 to 1, will allow us to see how connected points within the clusters are. The closer to 1 the better, as it will mean the points fall within the same cluster often.
        /// </summary>        
        private ClusteringMetrics Evaluate(ITransformer model)
        {
            var data = GetData(TestData);
            // Create predictions and compute metrics of the model by comparing to actual values in our test dataset.
            var predictions = model.Transform(data);
            // No label column is given, so the evaluation can only use the features and scores.
            return Context.Clustering.Evaluate(predictions, scoreColumnName: "Score", featureColumnName: "Features");
        }

        /// <summary>
        /// Save the Prediction in a csv file, as it can be used for other purposes later on.
        /// </summary>
        private void SaveCSV(IEnumerable<ClusteringOutputData> predictions, String csvlocation)
        {
            using (StreamWriter file = new StreamWriter(csvlocation))
            {
                // The header row is skipped by GetGroupedAbonents because "AbonentID" does not
                // parse as an integer.
                file.WriteLine($"AbonentID,SelectedClusterId");
                file.Flush();
                // Flushing after each line keeps what has been written so far on disk if a later
                // row throws.
                predictions.ToList().ForEach(prediction =>
                {
                    file.WriteLine($"{prediction.AbonentID},{prediction.SelectedClusterId}");
                    file.Flush();
                });
            }
        }

        /// <summary>
        /// Save the Prediction in a Vector Graphic format - '*.svg' -  (that means: infinate Zoom levels without losing resolution), as it can be used for graphical purposes later on.
        /// </summary>
        private void SavePlot(IEnumerable<ClusteringOutputData> predictions, String plotLocation)
        {
            var plotModel = new OxyPlot.PlotModel { IsLegendVisible = false };

            // Sorting the group ids gives each group a series in a fixed order, so the same groups
            // get the same colours from run to run.
            foreach (var cluster in predictions.Select(p => p.SelectedClusterId).Distinct().OrderBy(x => x))
            {
                var scatter = new OxyPlot.Series.ScatterSeries { MarkerType = OxyPlot.MarkerType.Circle, MarkerStrokeThickness = 2, Title = $"Group: {cluster}", RenderInLegend = true };
                var series = predictions
                    .Where(p => p.SelectedClusterId == cluster)
                    .Select(p => new OxyPlot.Series.ScatterPoint(p.Location[0], p.Location[1]))
                    .ToArray();
                scatter.Points.AddRange(series);
                plotModel.Series.Add(scatter);
            }

            // One distinct hue is made for each series, so the number of colours always matches
            // the number of groups.
            plotModel.DefaultColors = OxyPlot.OxyPalettes.HueDistinct(plotModel.Series.Count).Colors;

            var exporter = new OxyPlot.SvgExporter { Width = 800, Height = 600 };
            // FileMode.Create overwrites a chart left over for the same group count.
            using (var stream = new FileStream(plotLocation, FileMode.Create))
            {
                exporter.Export(plotModel, stream);
            }
        }

        private IDataView GetData(String DataPath)
        {
            // Columns 0 to 5 of the CSV are read as a 6-value Features vector and column 6 as the
            // AbonentID. The CSV written by the loader must keep that order.
            return Context.Data.LoadFromTextFile(
                        DataPath,
                        new TextLoader.Column[]
                        {
                            new TextLoader.Column("Features", DataKind.Single, new[] { new TextLoader.Range(0, 5) }),
                            new TextLoader.Column(nameof(GroupingInputData.AbonentID), DataKind.Single, 6)
                        },
                        separatorChar: ',',
                        hasHeader: true
                    );
        }

        public void SaveModel(Int32 NumberOfCluster)
        {
            try
            {
                // A group count that was never trained or loaded throws KeyNotFoundException; this
                // is caught and only logged.
                Context.Model.Save(Models[NumberOfCluster], Schemas[NumberOfCluster], String.Format(ModelOutputData, NumberOfCluster));
            }
            catch (Exception ex)
            {
                QuataRo.Shared.Logger.Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Populates 'Models' from a file. Will be used in <see cref="TestModel"/> and <see cref="ClusterizeTheAbonents(Int32)"/> Methods.
        /// </summary>
        public void LoadModel(Int32 NumberOfCluster)
        {
            try
            {
                // Models and Schemas are changed only after the load succeeds, so a failed load
                // leaves the earlier entries for that count.
                var model = Context.Model.Load(String.Format(ModelOutputData, NumberOfCluster), out DataViewSchema schema);

                if (Models.ContainsKey(NumberOfCluster))
                    Models[NumberOfCluster] = model;
                else
                    Models.Add(NumberOfCluster, model);

                if (Schemas.ContainsKey(NumberOfCluster))
                    Schemas[NumberOfCluster] = schema;
                else
                    Schemas.Add(NumberOfCluster, schema);
            }
            catch (Exception ex)
            {
                QuataRo.Shared.Logger.Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Get all Image Plots from the ImagePath directory (<see cref="PlotFolder"/>), transform and append them into a dictionary with key i=1,2,3... and value the image coded in Base64.
        /// </summary>
        public Dictionary<Int32, String> GetPlots()
        {
            var result = new Dictionary<Int32, String>();

            var d = new DirectoryInfo(PlotFolder);
            foreach (var file in d.GetFiles())
            {
                // Only files named by a number, such as "4.svg", are read; the number becomes the
                // key, so keys follow the group counts that were charted.
                if (Int32.TryParse(Path.GetFileNameWithoutExtension(file.Name), out Int32 idx))
                {
                    Byte[] bytes;
                    String b64;

                    try
                    {
                        var fs = new FileStream(file.FullName, FileMode.Open, FileAccess.Read);
                        bytes = new byte[fs.Length];
                        // A single Read call is used, and its return value is not checked against
                        // the length.
                        fs.Read(bytes, 0, Convert.ToInt32(fs.Length));
                        fs.Close();
                    }
                    catch
                    {
                        // A file that cannot be read is skipped and not added to the result.
                        continue;
                    }
                    try
                    {
                        b64 = Convert.ToBase64String(bytes, 0, bytes.Length);
                    }
                    catch
                    {
                        continue;

                    }

                    result.Add(idx, b64);
                }
            }

            return result;
        }

        /// <summary>
        /// Returns a list of pairs with the Abonent ID and the resulting group/cluster after launching 'ClusterizeTheAbonents'
        /// </summary>
        public List<KeyValuePair<Int32, Int32>> GetGroupedAbonents(Int32 NumberOfClusters)
        {
            var result = new List<KeyValuePair<int, int>>();

            // This throws FileNotFoundException if CreateCustomerClusters has not run for this
            // count since the folder was last cleared.
            foreach (var line in File.ReadAllLines(String.Format(CVSOutputData, NumberOfClusters)))
            {
                var split = line.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                // Lines with fewer than two fields, or with fields that do not parse, are skipped;
                // duplicate abonent ids are kept.
                if (split.Length > 1 && Int32.TryParse(split[0], out Int32 AbonentID) && Int32.TryParse(split[1], out Int32 Group))
                    result.Add(new KeyValuePair<int, int>(AbonentID, Group));
            }

            return result;
        }
    }
}
