/*
 * Checks tariff lookup, day types and currency conversion in the tarification classes using
 * hand-built data. Field reads a private instance field by reflection. WithTariffRecords uses
 * Field to put a list of tariff records under key 1 of the settings' private sorted list, which
 * CalculateTarif and GetIDforTarif then search.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Tariscope;
using Xunit;

namespace FlowCollector.Tests
{
    public class TarificationTests
    {
        private static object Field(object target, string name)
        {
            return target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(target);
        }

        // Puts tariff 1's records for plan 1 (id, date, price per MB in the main currency) into the
        // tariff settings of a new Tarification.
        private static Tarification WithTariffRecords(params object[] records)
        {
            var tarification = new Tarification();
            var settings = (TarifSettingsTable)Field(tarification, "tarifSettings");
            var list = new List<TarifSettingsRecord>();
            // Records arrive as triples of id, date and price; each triple becomes one
            // TarifSettingsRecord, with the remaining constructor arguments fixed.
            for (int i = 0; i < records.Length; i += 3)
                list.Add(new TarifSettingsRecord((int)records[i], 1, 1, (DateTime)records[i + 1], 1, (decimal)records[i + 2], "Traffic " + records[i], false));
            ((SortedList<int, List<TarifSettingsRecord>>)Field(settings, "slTarifSettings")).Add(1, list);
            return tarification;
        }

        [Fact]
        public void TrafficIsPricedByTheTariffRecordInForceOnItsDate()
        {
            // Record 10 starts at the beginning of the year with price 2, and record 11 starts in
            // June with price 5. A mid-March flow therefore gets 2 and id 10, and a July flow gets
            // 5.
            Tarification tarification = WithTariffRecords(10, new DateTime(2024, 1, 1), 2m, 11, new DateTime(2024, 6, 1), 5m);
            var settings = (TarifSettingsTable)Field(tarification, "tarifSettings");
            DateTime flow = new DateTime(2024, 3, 15, 10, 0, 0);

            int id;
            Assert.Equal(2m, tarification.CalculateTarif(1, 1, flow, 0, out id));
            Assert.Equal(10, id);
            Assert.Equal(10, settings.GetIDforTarif(1, 1, flow));
            Assert.Equal(5m, tarification.CalculateTarif(1, 1, new DateTime(2024, 7, 1), 0, out id));
        }

        [Fact]
        public void TwoTariffRecordsOfOneDateDoNotStopTheCharge()
        {
            // Both records start on the same day; the test expects record 12, the second in the
            // list, and its price of 3.
            Tarification tarification = WithTariffRecords(10, new DateTime(2024, 1, 1), 2m, 12, new DateTime(2024, 1, 1), 3m);
            var settings = (TarifSettingsTable)Field(tarification, "tarifSettings");
            DateTime flow = new DateTime(2024, 3, 15, 10, 0, 0);

            int id;
            Assert.Equal(12, settings.GetIDforTarif(1, 1, flow));
            Assert.Equal(3m, tarification.CalculateTarif(1, 1, flow, 0, out id));
            Assert.Equal(12, id);
        }

        [Fact]
        public void ADayWithNoEntryTakesTheDayTypeOfItsOwnWeekday()
        {
            var modifiers = new DateModifiers();
            // Key 1 has a single entry, day type 4, which falls on a Monday. The two tested days
            // are a Saturday and a Sunday and are expected to give day types 2 and 3, so the
            // Monday entry must not carry over to them.
            modifiers.slDateModifiers.Add(1, new SortedList<DateTime, byte> { { new DateTime(2024, 1, 1), 4 } });

            Assert.Equal(2, modifiers.GetDayType(new DateTime(2024, 3, 16), 1));
            Assert.Equal(3, modifiers.GetDayType(new DateTime(2024, 3, 17), 1));
        }

        [Fact]
        public void AConversionThatFailedLeavesNoRateForTheNextOne()
        {
            var rates = new CurrencyRatesCache();
            rates.AddCurrency(new Rate(new DateTime(2024, 3, 1), 2, 3m, 1));
            // Currency 2 gets the same rate twice, while currency 3 has rate 10 from an earlier
            // month.
            rates.AddCurrency(new Rate(new DateTime(2024, 3, 1), 2, 3m, 1));
            rates.AddCurrency(new Rate(new DateTime(2024, 2, 1), 3, 10m, 1));
            DateTime flow = new DateTime(2024, 4, 5);

            rates.ConvertToMainCurrency(flow, 2, 1m);

            // 20 is 2 × 10, using currency 3's own rate; currency 2's rate of 3 would give 6.
            Assert.Equal(20m, rates.ConvertToMainCurrency(flow, 3, 2m));
        }
    }
}
