/*
 * Exercises the flow aggregators and the Tariscope tariff tables on hand-built NetFlow v9 records.
 * It covers flow keys and summed counters, time buckets, start and stop without a reachable
 * database or with options that do not parse, classification of addresses by equipment network
 * ranges, volume-scaled charging and service-link lookup. Most tests reach private methods and
 * fields by name through reflection, either with Call or with GetField, so renaming those members
 * breaks the tests only when they run. Record stores every field in network byte order, using the
 * byte helpers of ArrayExtensions.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using FlowCollector.Aggregator;
using FlowCollector.Aggregator.Standalone;
using FlowCollector.Aggregator.Tariscope;
using IPCollector;
using QuataRo.FlowCollector.Protocols;
using QuataRo.Shared.Extensions;
using Tariscope;
using Xunit;

namespace FlowCollector.Tests
{
    public class AggregationTests
    {
        /// <summary>
        /// Builds a record whose fields are in big-endian order. BitConverter gives the address in
        /// host order, little-endian on usual hosts, and Reverse flips it. The port is written high
        /// byte first. For IN_BYTES, the seven-byte array starts with three zeros, which Skip(3)
        /// drops, so only the low 32 bits of octets survive; for example, 0xFFFFFFF0 becomes FF FF
        /// FF F0.
        /// </summary>
        private static FlowRecord Record(string src, string dst, ushort srcPort, ulong octets)
        {
            var r = new FlowRecord(FlowVersionEnum.NetflowV9);
            r.Fields[TemplateType.IPV4_SRC_ADDR] = BitConverter.GetBytes(AddressHelpers.StringToIPV4(src)).Reverse();
            r.Fields[TemplateType.IPV4_DST_ADDR] = BitConverter.GetBytes(AddressHelpers.StringToIPV4(dst)).Reverse();
            r.Fields[TemplateType.L4_SRC_PORT] = new[] { (byte)(srcPort >> 8), (byte)srcPort };
            r.Fields[TemplateType.IN_BYTES] = new byte[] { 0, 0, 0, (byte)(octets >> 24), (byte)(octets >> 16), (byte)(octets >> 8), (byte)octets }.Skip(3);
            return r;
        }

        [Fact]
        public void RecordsWithEqualKeyFieldsShareAKeyAndTheirCountersAreSummed()
        {
            // The key uses addresses only. a and b differ only in source port, so they must share
            // a key, while c has another destination. A key built from a field the record lacks,
            // IPV6_SRC_ADDR, is expected to have no value.
            var keyFields = new[] { TemplateType.IPV4_SRC_ADDR, TemplateType.IPV4_DST_ADDR };
            FlowRecord a = Record("10.0.0.1", "10.0.0.2", 1000, 0xFFFFFFF0);
            FlowRecord b = Record("10.0.0.1", "10.0.0.2", 2000, 0x20);
            FlowRecord c = Record("10.0.0.1", "10.0.0.3", 1000, 1);

            Assert.Equal(FlowKeyBuilder.GetFlowKey(a, keyFields), FlowKeyBuilder.GetFlowKey(b, keyFields));
            Assert.NotEqual(FlowKeyBuilder.GetFlowKey(a, keyFields), FlowKeyBuilder.GetFlowKey(c, keyFields));
            Assert.False(FlowKeyBuilder.GetFlowKey(a, new[] { TemplateType.IPV6_SRC_ADDR }).HasValue());

            // Merges b into a. 0xFFFFFFF0 + 0x20 = 0x100000010 does not fit in 32 bits, so the
            // expected sum checks that the counter is wider than the 4-byte field it was read
            // from. a keeps its own source port of 1000, not b's 2000.
            AggregateProcessor.Aggregate(a, b);

            Assert.Equal(0x100000010UL, a.inBytes);
            Assert.Equal((ushort)1000, a.SrcPort);
        }

        /// <summary>
        /// Uses empty storage and an unset event. Null options become an empty
        /// AggregatorSpecialOptions string, which the "without options" tests rely on.
        /// </summary>
        private static TariscopeAggregator Tariscope(TariscopeAggregatorConfiguration options)
        {
            return new TariscopeAggregator(new FlowsStorage(), new ManualResetEvent(false))
            {
                Configuration = new FlowCollectorConfig { AggregatorSpecialOptions = options == null ? string.Empty : options.ToXml() }
            };
        }

        /// <summary>
        /// Invokes a non-public instance method by name. If the name is not found, GetMethod
        /// returns null and the call throws; if the name is overloaded, GetMethod throws an
        /// AmbiguousMatchException.
        /// </summary>
        private static object Call(object target, string method, params object[] args)
        {
            return target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(target, args);
        }

        /// <summary>
        /// Worked example for 12:37:45: minutes give 12:37:00, ten minutes 12:30:00, hours 12:00:00
        /// and days midnight, while NoAggregate leaves the time as it is.
        /// </summary>
        [Theory]
        [InlineData(AggregateTimeModeEnum.NoAggregate, "2024-03-15 12:37:45")]
        [InlineData(AggregateTimeModeEnum.EveryMinute, "2024-03-15 12:37:00")]
        [InlineData(AggregateTimeModeEnum.Every10Min, "2024-03-15 12:30:00")]
        [InlineData(AggregateTimeModeEnum.OnePerHour, "2024-03-15 12:00:00")]
        [InlineData(AggregateTimeModeEnum.OnePerDay, "2024-03-15 00:00:00")]
        public void TariscopeAggregatorPutsARecordTimeIntoItsBucket(AggregateTimeModeEnum mode, string expected)
        {
            var aggregator = Tariscope(new TariscopeAggregatorConfiguration { AggregateTime = mode });
            Assert.Equal(DateTime.Parse(expected), Call(aggregator, "AggregateTime", new DateTime(2024, 3, 15, 12, 37, 45)));
        }

        [Fact]
        public void TariscopeAggregatorWithoutOptionsBucketsByTheHour()
        {
            Assert.Equal(new DateTime(2024, 3, 15, 12, 0, 0), Call(Tariscope(null), "AggregateTime", new DateTime(2024, 3, 15, 12, 37, 45)));
        }

        [Theory]
        [InlineData(AggregateTimeModeEnum.EveryMinute)]
        [InlineData(AggregateTimeModeEnum.Every10Min)]
        [InlineData(AggregateTimeModeEnum.OnePerHour)]
        public void TariscopeAggregatorPutsRecordsOfOneBucketUnderOneTime(AggregateTimeModeEnum mode)
        {
            // 12:37:45.120 and 12:37:46.870 share the minute, the ten minutes and the hour, so
            // each bucket must drop seconds and milliseconds alike.
            var aggregator = Tariscope(new TariscopeAggregatorConfiguration { AggregateTime = mode });
            Assert.Equal(Call(aggregator, "AggregateTime", new DateTime(2024, 3, 15, 12, 37, 45, 120)), Call(aggregator, "AggregateTime", new DateTime(2024, 3, 15, 12, 37, 46, 870)));
        }

        [Fact]
        public void TariscopeAggregatorWithoutItsDatabaseRefusesToStartAndStillStops()
        {
            var aggregator = Tariscope(null);
            // Port 1 on loopback with a 2-second timeout makes the connection fail fast. Start
            // must then report failure, and Stop must still succeed.
            aggregator.Configuration.ConnectionString = "Data Source=127.0.0.1,1;User ID=sa;Password=x;Connect Timeout=2";

            Assert.False(aggregator.Start());
            Assert.True(aggregator.Stop());
        }

        [Fact]
        public void StandaloneAggregatorWhoseOptionsDoNotParseStartsAndStops()
        {
            // An empty options string does not parse, yet the standalone aggregator is expected to
            // start anyway.
            var aggregator = new StandaloneAggregator(new FlowsStorage(), new ManualResetEvent(false)) { Configuration = new FlowCollectorConfig { AggregatorSpecialOptions = string.Empty } };

            Assert.True(aggregator.Start());
            Assert.True(aggregator.Stop());
        }

        [Fact]
        public void AddressesAreClassifiedByTheNetworkRangesOfTheirEquipment()
        {
            var aggregator = Tariscope(null);
            uint ip(string a) => AddressHelpers.StringToIPV4(a);
            typeof(TariscopeAggregator).GetField("InternalNetworks", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(aggregator,
                new Dictionary<int, List<IpNetworkRange>> { { 1, new List<IpNetworkRange> { new IpNetworkRange(1, ip("10.0.0.0"), ip("10.0.255.255"), 0, 0) } } });
            typeof(TariscopeAggregator).GetField("ExternalNetworks", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(aggregator,
                new Dictionary<int, HashSet<IpNetworkRange>> { { 1, new HashSet<IpNetworkRange> { new IpNetworkRange(1, ip("8.8.8.0"), ip("8.8.8.255"), 7, 3) } } });

            var inside = (TariscopeNetworkInfo)Call(aggregator, "GetFlowLocation", ip("10.0.255.255"), 1);
            var outside = (TariscopeNetworkInfo)Call(aggregator, "GetFlowLocation", ip("8.8.8.8"), 1);
            var unknown = (TariscopeNetworkInfo)Call(aggregator, "GetFlowLocation", ip("9.9.9.9"), 1);
            var otherEquipment = (TariscopeNetworkInfo)Call(aggregator, "GetFlowLocation", ip("10.0.0.5"), 2);

            Assert.True(inside.IsInternal);
            // An internal hit reports the address itself, an external hit reports the start of its
            // range, and a miss reports 0.
            Assert.Equal(ip("10.0.255.255"), inside.NetworkIP);
            Assert.False(outside.IsInternal);
            Assert.Equal(ip("8.8.8.0"), outside.NetworkIP);
            Assert.Equal(7, outside.ZoneID);
            Assert.Equal(3, outside.CategoryID);
            Assert.False(unknown.IsInternal);
            Assert.Equal(0u, unknown.NetworkIP);
            Assert.False(otherEquipment.IsInternal);
        }

        [Fact]
        public void TrafficOfARecordIsChargedPerVolumeRangeOfItsTariff()
        {
            var tarification = new Tarification();
            // Fills the private range table of tariff 5 directly, with the larger bound listed
            // first.
            var table = typeof(Tarification).GetField("trafficScaleRanges", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(tarification);
            var ranges = (SortedList<int, List<TrafficScaleRanges>>)table.GetType().GetField("slTrafficScaleRanges", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(table);
            ranges.Add(5, new List<TrafficScaleRanges> { new TrafficScaleRanges(5, 3 * 1048576UL, 0.5f), new TrafficScaleRanges(5, 1048576UL, 1f) });

            // Charges 4 MiB of traffic starting from 524288 bytes (0.5 MiB) already counted.
            List<TrafficCost> parts = tarification.CalculateScaledTarif(5, 524288, 4 * 1048576UL);

            // The expected parts imply that each range's volume is an upper bound: 0.5 to 1 MiB at
            // factor 1, 1 to 3 MiB at 0.5, and the last 1.5 MiB beyond every range at 1.0. The
            // parts add back up to 4 MiB.
            Assert.Equal(new[] { 524288UL, 2097152UL, 1572864UL }, parts.ConvertAll(x => x.TrafficRate));
            Assert.Equal(new[] { 1.0, 0.5, 1.0 }, parts.ConvertAll(x => x.ScaleFactor));
            // Tariff 6 has no ranges, so the whole 4 MiB is expected as one part.
            Assert.Equal(4 * 1048576UL, Assert.Single(tarification.CalculateScaledTarif(6, 0, 4 * 1048576UL)).TrafficRate);
        }

        [Fact]
        public void AServiceLinkLoadedWithoutADnIsFoundForAChargeWithoutADn()
        {
            // The connection is never opened and has no connection string, so the lookup has to be
            // answered from the in-memory list.
            var table = new AbonentServicesTable();
            var links = (SortedList<int, List<AbonentServicesRecord>>)typeof(AbonentServicesTable).GetField("slAbonentServices", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(table);
            // As the reload stores a link whose DN is NULL.
            links.Add(7, new List<AbonentServicesRecord> { new AbonentServicesRecord(42, 7, 3, DateTime.MinValue, DateTime.MaxValue, " ", -1, decimal.One) });

            // The charge of a tariff that does not account DNs asks with DN 0; a miss would add a new link in the database.
            Assert.Equal(42, table.GetAbonentServiceID(7, 3, 0, new System.Data.SqlClient.SqlConnection()));
        }
    }

    internal static class ArrayExtensions
    {
        /// <summary>
        /// Reverses the array in place and returns that same array, not a copy.
        /// </summary>
        public static byte[] Reverse(this byte[] value) { Array.Reverse(value); return value; }
        /// <summary>
        /// Copies everything after the first count bytes into a new array; count must not exceed
        /// Length.
        /// </summary>
        public static byte[] Skip(this byte[] value, int count) { var r = new byte[value.Length - count]; Array.Copy(value, count, r, 0, r.Length); return r; }
    }
}
