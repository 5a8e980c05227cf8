/*
 * Tests the provider import against JSON built from the export model. It also tests reading
 * countries from a codes file and how a file import ends when the file is missing, unreadable, or
 * the database cannot be reached. The export test builds wrappers that refer to each other by
 * Guid, serialises them with Newtonsoft.Json and checks that ImportProviderManager rebuilds every
 * link and value. The file-import tests collect the Completed event arguments and check their
 * success flag and message.
 */
namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Tests
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Newtonsoft.Json;
    using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Managers;
    using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models;
    using QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers;
    using Xunit;

    public class TelephoneCodesTests
    {
        [Fact]
        public void ProviderExportJsonImportsWithItsLinks()
        {
            // The export model as ExportProviderManager.Get links it: wrappers carry Guids and
            // point at each other by them; GetJSON serialises it as below.
            var plan = new Plan { ID = Guid.NewGuid(), Body = new DAL.Plane { Name = "Business", Description = "Plan B" } };
            var currency = new Currency { ID = Guid.NewGuid(), Body = new DAL.CurrencyName { Name = "Euro", Code = "EUR", Description = "" } };
            // A setting refers to its plan and currency only by their Guids, and those links must
            // survive the round trip.
            var setting = new Models.Wrappers.TarifSetting
            {
                ID = Guid.NewGuid(), PlanLink = plan.ID, CurrencyLink = currency.ID,
                Body = new DAL.TarifSetting { Tarif = 0.25m, RoundTo = 60, RecDate = new DateTime(2024, 1, 1) }
            };
            // SettingLinks is filled through a collection initializer, so the tarif names its
            // settings by Guid.
            var tarif = new Tarif { ID = Guid.NewGuid(), Body = new DAL.Tarif { Name = "Mobile", ProviderID = 3 }, SettingLinks = { setting.ID } };
            // A code refers to its tarif by Guid and carries names per locale, keyed by culture
            // name.
            var code = new Code
            {
                TarifLink = tarif.ID, CallType = 2,
                Body = new DAL.TelephoneCodeInfo { Code = "38050", Name = "Mobile UA" },
                Names = new Dictionary<string, string> { { "en-US", "Mobile UA" } }
            };
            // Only the outgoing part is filled; the incoming part stays empty and must import as
            // empty.
            var exported = new ProviderConfigurationModel { Name = "Provider", Description = "Exported" };
            exported.Plans.Add(plan);
            exported.Currencies.Add(currency);
            exported.Outgoing.Tarifs.Add(tarif);
            exported.Outgoing.Settings.Add(setting);
            exported.Outgoing.Codes.Add(code);

            // The import manager takes the serialised text and exposes the rebuilt model; it is
            // disposed at the end of the test.
            using var import = new ImportProviderManager(JsonConvert.SerializeObject(exported));
            var model = import.Model;

            Assert.Equal("Provider", model.Name);
            Assert.Equal(setting.ID, model.Outgoing.Tarifs[0].SettingLinks[0]);
            Assert.Equal(plan.ID, model.Outgoing.Settings[0].PlanLink);
            Assert.Equal(currency.ID, model.Outgoing.Settings[0].CurrencyLink);
            Assert.Equal(0.25m, model.Outgoing.Settings[0].Body.Tarif);
            Assert.Equal(new DateTime(2024, 1, 1), model.Outgoing.Settings[0].Body.RecDate);
            Assert.Equal("EUR", model.Currencies[0].Body.Code);
            Assert.Equal("Business", model.Plans[0].Body.Name);
            Assert.Equal(tarif.ID, model.Outgoing.Codes[0].TarifLink);
            Assert.Equal("38050", model.Outgoing.Codes[0].Body.Code);
            Assert.Equal("Mobile UA", model.Outgoing.Codes[0].Names["en-US"]);
            // Nothing was put in the incoming section, so nothing must appear there after import.
            Assert.Empty(model.Incoming.Codes);
        }

        [Fact]
        public void CountriesOfACodesFileAreNamedInTheLocaleAndSorted()
        {
            string file = Path.GetTempFileName();
            // Countries are keyed by the code with a plus sign. The first country also has cities,
            // and only it has a German name.
            File.WriteAllText(file, @"{ ""Data"": {
                ""+49"": { ""Code"": ""49"", ""Names"": { ""en-US"": ""Germany"", ""de-DE"": ""Deutschland"" },
                           ""Cities"": [ { ""Code"": ""4930"", ""Names"": { ""en-US"": ""Berlin"" } } ] },
                ""+33"": { ""Code"": ""33"", ""Names"": { ""en-US"": ""France"" } },
                ""+1"":  { ""Code"": ""1"",  ""Names"": { ""en-US"": ""Canada"" } } } }");
            try
            {
                // Asking for the German locale uses the German name where one exists and otherwise
                // the English one.
                var countries = new ImportFromFileManager().GetCountries(file, "de-DE");

                // The order follows the shown names, Canada, Deutschland then France, not the
                // keys, which would sort as +1, +33, +49.
                Assert.Equal(new[] { "+1", "+49", "+33" }, countries.ConvertAll(x => x.Key));
                Assert.Equal("Deutschland", countries[1].Value);
                Assert.Equal("France", countries[2].Value);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ImportOfAMissingOrBrokenFileEndsUnsuccessfully()
        {
            string broken = Path.GetTempFileName();
            File.WriteAllText(broken, "{ not json");
            var missing = new List<ImportFromFileCompleteEventArgs>();
            var unreadable = new List<ImportFromFileCompleteEventArgs>();
            try
            {
                // The ".none" suffix points at a file that does not exist, so the import must end
                // with a not-found message.
                var manager = new ImportFromFileManager(new ImportFromFileOptions { File = broken + ".none", AllCountries = true });
                manager.Completed += missing.Add;
                manager.Start();

                // The second import reads text that is not JSON; DeleteAfterProcess must still
                // remove the file after the failure.
                manager = new ImportFromFileManager(new ImportFromFileOptions { File = broken, AllCountries = true, DeleteAfterProcess = true });
                manager.Completed += unreadable.Add;
                manager.Start();
                manager.Dispose();
            }
            finally
            {
                // Only the never-created ".none" path is deleted here; File.Delete does nothing
                // for a missing file. The broken file is expected gone already.
                File.Delete(broken + ".none");
            }

            Assert.Equal("The file is not found.", missing[0].Message);
            Assert.All(missing, x => Assert.False(x.IsSuccess));
            // The last event raised must carry the read failure message.
            Assert.Equal("The codes file cannot be read.", unreadable[unreadable.Count - 1].Message);
            Assert.All(unreadable, x => Assert.False(x.IsSuccess));
            Assert.False(File.Exists(broken));
        }

        [Fact]
        public void ImportThatCannotReachTheDatabaseEndsUnsuccessfully()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, @"{ ""Data"": { ""+33"": { ""Code"": ""33"", ""Names"": { ""en-US"": ""France"" } } } }");
            // Port 1 on loopback with a two-second timeout makes the database connection fail
            // quickly.
            Settings.TariscopeSettings.Connection.ConnectionString = "Server=127.0.0.1,1;Encrypt=False;Connect Timeout=2";
            // The Completed event may be raised on another thread, so a blocking collection is
            // used and the test waits up to 60 seconds for it.
            var completed = new System.Collections.Concurrent.BlockingCollection<ImportFromFileCompleteEventArgs>();
            try
            {
                var manager = new ImportFromFileManager(new ImportFromFileOptions { File = file, AllCountries = true });
                manager.Completed += completed.Add;
                manager.Start();

                Assert.True(completed.TryTake(out var result, TimeSpan.FromSeconds(60)));
                Assert.False(result.IsSuccess);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
