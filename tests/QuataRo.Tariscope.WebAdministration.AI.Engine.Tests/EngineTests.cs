/*
 * Trains, tests, saves and reloads the three prediction engines on synthetic rows whose outcome is
 * known in advance. Each test writes CSV files to the paths the engine exposes (TrainData,
 * TestData, PredictData) under a per-test temp folder, then calls TrainModel before any scoring or
 * clustering. The payment test fits a fixed linear formula, the segmentation test builds three
 * groups that differ in direction, and the silence test contrasts business hours with the rest of
 * the day. Dispose removes the folder.
 */
using QuataRo.Tariscope.WebAdministration.AI.Engine;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Profiles;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Tests
{
    public class EngineTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets its own folder and no
        /// test sees another test's models or data.
        /// </summary>
        private readonly string Root = Path.Combine(Path.GetTempPath(), "ai-engine-tests-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(Root)) Directory.Delete(Root, true);
        }

        // Writes rows the way the data loaders do: header and rows from the input type itself.
        private static void WriteCsv(string path, IEnumerable<IInputData> rows)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            var list = rows.ToList();
            // The header is taken from the first row, so rows must not be empty, or list[0]
            // throws. Header and rows both use "," as the separator.
            File.WriteAllLines(path, new[] { list[0].GetCSVHeader(",") }.Concat(list.Select(r => r.GetCSVRow(","))));
        }

        private static IEnumerable<IInputData> PaymentRows(int count, int seed)
        {
            // A fixed seed makes the data repeatable; seeds 1 and 2 give different training and
            // test rows.
            var rnd = new Random(seed);
            for (int i = 0; i < count; i++)
            {
                var row = new PredictionInputData
                {
                    CallsCost_Local = (float)(rnd.NextDouble() * 10),
                    CallsCost_Mobile = (float)(rnd.NextDouble() * 10),
                    ServiceAmount_Other = (float)(rnd.NextDouble() * 10),
                };
                // The charge is an exact linear formula, for example Local 1, Mobile 2 and Other 3
                // give 2+6+3+5=16. A regression can therefore reach the RSquared above 0.9 that is
                // asserted below.
                row.MonthCharge = 2 * row.CallsCost_Local + 3 * row.CallsCost_Mobile + row.ServiceAmount_Other + 5;
                yield return row;
            }
        }

        [Fact]
        public void RecommendedPayment_TrainsOnMonthChargeAndPredictsTestRows()
        {
            var engine = new RecommendedPaymentEngine("", Root);
            WriteCsv(engine.TrainData, PaymentRows(300, 1));
            WriteCsv(engine.TestData, PaymentRows(60, 2));

            engine.TrainModel();
            var metrics = engine.TestModel();

            Assert.True(metrics.RSquared > 0.9, $"RSquared {metrics.RSquared}");

            // A saved model loads back into a fresh engine and scores the same test rows alike.
            engine.SaveModel(1);
            var reloaded = new RecommendedPaymentEngine("", Root);
            reloaded.LoadModel(1);
            // The reloaded model must match the original RSquared to 6 decimal places.
            Assert.Equal(metrics.RSquared, reloaded.TestModel().RSquared, 6);
        }

        private static IEnumerable<IInputData> GroupingRows(int group, int count, int firstId, Random rnd)
        {
            for (int i = 0; i < count; i++)
            {
                var row = new GroupingInputData
                {
                    PaidInCalls = (float)rnd.NextDouble(),
                    PaidOutCalls = (float)rnd.NextDouble(),
                    PaidOtherCalls = (float)rnd.NextDouble(),
                    PaymentForCalls = (float)rnd.NextDouble(),
                    PaymentForServices = (float)rnd.NextDouble(),
                    MonthCharge = (float)rnd.NextDouble(),
                    AbonentID = firstId + i
                };
                // Each group leans on one column, so the groups differ in direction (rows are
                // normalised before clustering).
                switch (group)
                {
                    // Adding 50 to a value otherwise drawn from 0..1 makes that column dominate
                    // the row's direction.
                    case 0: row.PaidInCalls += 50; break;
                    case 1: row.PaidOutCalls += 50; break;
                    default: row.PaymentForServices += 50; break;
                }
                yield return row;
            }
        }

        [Fact]
        public void Segmentation_GroupsAbonentsWithAlikeFiguresTogether()
        {
            var rnd = new Random(3);
            // The three batches share one Random, so they draw different values. Their ids are
            // 100-114, 200-214 and 300-314, and the assertions below rely on these ranges.
            var rows = GroupingRows(0, 15, 100, rnd).Concat(GroupingRows(1, 15, 200, rnd)).Concat(GroupingRows(2, 15, 300, rnd)).ToList();
            var engine = new SegmentationEngine("", Root);
            WriteCsv(engine.TrainData, rows);
            WriteCsv(engine.PredictData, rows);

            // The same group count of 3 is used for training, clustering and reading the groups
            // back.
            engine.TrainModel(3);
            engine.CreateCustomerClusters(3);

            var grouped = engine.GetGroupedAbonents(3);
            Assert.Equal(45, grouped.Count);
            var clusterOf = grouped.ToDictionary(p => p.Key, p => p.Value);
            foreach (var first in new[] { 100, 200, 300 })
                Assert.All(Enumerable.Range(first, 15), id => Assert.Equal(clusterOf[first], clusterOf[id]));
            // The three groups must land in three different clusters, not merely stay together.
            Assert.Equal(3, new[] { clusterOf[100], clusterOf[200], clusterOf[300] }.Distinct().Count());

            // The chart of the 3-group split is offered under its group count.
            Assert.Equal(new[] { 3 }, engine.GetPlots().Keys.ToArray());
        }

        private static IEnumerable<IInputData> SilenceRows(int days)
        {
            for (int d = 0; d < days; d++)
            {
                // Days 5 and 6 of each 7-day run are days off.
                bool dayOff = d % 7 >= 5;
                for (int h = 0; h < 24; h++)
                {
                    // Busy only from hour 8 to 17 on working days. Busy hours get a silence of
                    // 60-80 and all other hours 3000-3200; for example, day 1 gives 70 and 3100.
                    bool busy = !dayOff && h >= 8 && h < 18;
                    yield return new SilenceCycleInputData
                    {
                        IntervalNum = h,
                        IsDayOff = dayOff ? 1 : 0,
                        IsBusines = busy ? 1 : 0,
                        MaxSilence = busy ? 60 + (d % 3) * 10 : 3000 + (d % 3) * 100
                    };
                }
            }
        }

        [Fact]
        public void SilenceCycle_ForecastsLongerSilenceOutsideBusinessHours()
        {
            // OneHour division splits a day into 24 intervals.
            var engine = new SilenceCycleEngine(new SilenceCycleProfile { DivisionType = DayDivisionType.OneHour }, Root);
            WriteCsv(engine.TrainData, SilenceRows(28));
            // Two days of test rows are written, 48 in all.
            WriteCsv(engine.TestData, SilenceRows(2));

            engine.TrainModel();

            // One day of one-hour divisions is read back for the forecast.
            var rows = engine.GetTestRows().ToList();
            Assert.Equal(24, rows.Count);

            // MaxSilence is zeroed on each row, so the stored silence is not passed to Predict.
            var predicted = rows.Select(r => { r.MaxSilence = 0; return engine.Predict(r).Score; }).ToList();
            // Index 3 is hour 3, trained at about 3000, and index 12 is midday, trained at 60-80
            // on working days.
            Assert.True(predicted[3] > 1000, $"night {predicted[3]}");
            Assert.True(predicted[12] < 500, $"midday {predicted[12]}");
        }
    }
}
