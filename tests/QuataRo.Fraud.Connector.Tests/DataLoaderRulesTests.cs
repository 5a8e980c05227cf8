/*
 * Runs private steps of TariscopeDataLoader by reflection, on an instance whose constructor never
 * ran. CallsToAnalyticData makes per-destination-class rows from one period's calls, Aggregate
 * merges the rows of several periods and AddMissings adds the classes 0 to 9. All calls share one
 * abonent and one set of dialing codes.
 */
using QuataRo.Fraud.Connector.Managers;
using QuataRo.Fraud.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using Xunit;

namespace QuataRo.Fraud.Connector.Tests
{
    /// <summary>
    /// The baseline rules of TariscopeDataLoader.Load, run on calls made here instead of read from
    /// SQL Server (the loader is made without opening its connection).
    /// </summary>
    public class DataLoaderRulesTests
    {
        /// <summary>
        /// GetUninitializedObject runs no constructor and leaves every field at its default, so the
        /// methods called must not need state a constructor would set.
        /// </summary>
        private readonly TariscopeDataLoader Loader = (TariscopeDataLoader)RuntimeHelpers.GetUninitializedObject(typeof(TariscopeDataLoader));

        /// <summary>
        /// Looks up a non-public instance method by name. A misspelled name makes GetMethod return
        /// null, and the call then throws.
        /// </summary>
        private T Invoke<T>(string name, params object[] args) =>
            (T)typeof(TariscopeDataLoader).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Loader, args);

        private static Call NewCall(string destination, int seconds)
        {
            // The true argument lets Activator use a non-public parameterless constructor. The
            // destinations below are read against the codes set here.
            var call = (Call)Activator.CreateInstance(typeof(Call), true);
            call.AbonentID = 5;
            call.CountryCode = "7";
            call.AreaCode = "495";
            call.LongDistancePrefix = "8";
            call.InternationalCode = "10";
            call.Destination = destination;
            call.DurationSeconds = seconds;
            return call;
        }

        [Fact]
        public void OnePeriod_IsCountedPerDestinationClassWithLongestCall()
        {
            var calls = new List<Call>
            {
                NewCall("1234567", 30),        // local: becomes 74951234567, class 7495
                NewCall("5654321", 90),        // local again
                NewCall("8103712345", 20),     // international: 3712345, class 3
                NewCall("8812345", 10),        // long distance: 7812345, class 7
                NewCall("8109912345", 40),     // international to an additional code "99"
            };

            // The extra codes come as a comma list: "99" plus two empty items. 8109912345 drops
            // prefix 8 and code 10, and 9912345 starts with 99, so it lands in class 99.
            var data = Invoke<List<AnalyticData>>("CallsToAnalyticData", calls, "99,,");

            var local = data.Single(x => x.DestinationIdentity == 7495);
            Assert.Equal(2, local.Count);
            Assert.Equal(90, local.MaxDuration);
            Assert.Equal(1, data.Single(x => x.DestinationIdentity == 3).Count);
            Assert.Equal(1, data.Single(x => x.DestinationIdentity == 7).Count);
            Assert.Equal(40, data.Single(x => x.DestinationIdentity == 99).MaxDuration);
            Assert.All(data, x => Assert.Equal(5, x.AbonentId));
        }

        [Fact]
        public void Periods_AreMergedByBusiestPeriodAndEveryClassZeroToNineHasARow()
        {
            var periods = new List<AnalyticData>
            {
                new AnalyticData { AbonentId = 5, DestinationIdentity = 7495, Count = 3, MaxDuration = 100 },
                new AnalyticData { AbonentId = 5, DestinationIdentity = 7495, Count = 5, MaxDuration = 40 },
                new AnalyticData { AbonentId = 5, DestinationIdentity = 3, Count = 1, MaxDuration = 20 },
            };

            // Count and MaxDuration are each taken as a maximum on their own: 5 comes from the
            // second period and 100 from the first.
            var merged = Invoke<List<AnalyticData>>("Aggregate", periods);
            var local = merged.Single(x => x.DestinationIdentity == 7495);
            Assert.Equal(5, local.Count);          // the busiest period, not the sum 8
            Assert.Equal(100, local.MaxDuration);

            var full = Invoke<List<AnalyticData>>("AddMissings", merged, 5);
            // The result holds the merged 7495 and 3, plus nine rows with count 0 for classes 0,
            // 1, 2, 4, 5, 6, 7, 8 and 9. Class 3 keeps its own count.
            Assert.Equal(11, full.Count);
            Assert.All(Enumerable.Range(0, 10), i => Assert.Single(full, x => x.DestinationIdentity == i));
            Assert.Equal(1, full.Single(x => x.DestinationIdentity == 3).Count);
            Assert.Equal(0, full.Single(x => x.DestinationIdentity == 9).Count);
        }
    }
}
